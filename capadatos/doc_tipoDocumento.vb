Namespace samm_datos
    Public Class doc_tipoDocumento
        Inherits registro

        ''' <summary>
        ''' Loaded with Convert.ChangeType; a table with no esSalida column leaves it False, and
        ''' updates skip it.
        ''' </summary>
        Public Property a_bol_esSalida As Boolean

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("doc_tipoDocumento")
            s_cargar(p_int_id)
        End Sub

        Public Shared Function f_dttdoc_tipoDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            ' The list reads view_doc_tipoDocumento, while instances load and save the table
            ' doc_tipoDocumento itself.
            Return f_dtt_lista("doc_tipoDocumento", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
