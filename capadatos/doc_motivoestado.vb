' Lists the rows of view_doc_motivoestado through registro's shared list query.
Namespace samm_datos
    ''' <summary>List only: the rows of view_doc_motivoestado.</summary>
    Public Class doc_motivoestado
        Inherits registro

        ''' <summary>
        ''' Private, so no code outside this class can create one; only the shared list is used.
        ''' </summary>
        Private Sub New()
            MyBase.New("doc_motivoestado")
        End Sub

        ''' <summary>
        ''' An empty p_str_empresa returns every company's rows, while "1,2" keeps the rows whose
        ''' eid is 1 or 2.
        ''' </summary>
        Public Shared Function f_dttdoc_motivoestados(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("doc_motivoestado", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
