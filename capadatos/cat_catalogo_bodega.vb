Namespace samm_datos
    ''' <summary>List only: the rows of view_cat_catalogo_bodega.</summary>
    Public Class cat_catalogo_bodega
        Inherits registro

        ''' <summary>
        ''' registro has only a constructor that takes the table name, so one must be declared here;
        ''' being Private, it leaves the shared list below as the only entry point.
        ''' </summary>
        Private Sub New()
            MyBase.New("cat_catalogo_bodega")
        End Sub

        Public Shared Function f_dttcat_catalogo_bodegas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("cat_catalogo_bodega", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
