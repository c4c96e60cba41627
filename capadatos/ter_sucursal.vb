Namespace samm_datos
    ''' <summary>List only: the rows of view_ter_sucursal.</summary>
    Public Class ter_sucursal
        Inherits registro

        ''' <summary>
        ''' registro demands a table name in its only constructor; this Private one satisfies that
        ''' and keeps the shared list as the sole way in.
        ''' </summary>
        Private Sub New()
            MyBase.New("ter_sucursal")
        End Sub

        Public Shared Function f_dttter_sucursales(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("ter_sucursal", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
