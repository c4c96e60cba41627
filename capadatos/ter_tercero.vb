Namespace samm_datos
    ''' <summary>List only: the rows of view_ter_tercero.</summary>
    Public Class ter_tercero
        Inherits registro

        Private Sub New()
            MyBase.New("ter_tercero")
        End Sub

        ''' <summary>
        ''' Leaving out the company argument passes "", which the company condition treats as no
        ''' restriction at all.
        ''' </summary>
        Public Shared Function f_dttter_terceros(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("ter_tercero", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
