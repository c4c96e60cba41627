Namespace samm_datos
    ''' <summary>List only: the rows of view_gen_config.</summary>
    Public Class gen_config
        Inherits registro

        Private Sub New()
            MyBase.New("gen_config")
        End Sub

        ''' <summary>
        ''' Empty columns select *; otherwise the text goes as written after select, so "id, eid"
        ''' returns just those two columns.
        ''' </summary>
        Public Shared Function f_dttgen_configes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("gen_config", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
