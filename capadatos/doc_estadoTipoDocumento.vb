Namespace samm_datos
    Public Class doc_estadoTipoDocumento
        Inherits registro

        Public Property a_str_estadoTipoDocumento_codigo As String
        ''' <summary>
        ''' Set through Convert.ChangeType, so a numeric column gives True for any nonzero value and
        ''' False for 0; a null leaves False.
        ''' </summary>
        Public Property a_bol_afectaInventario As Boolean
        ''' <summary>
        ''' A null orden leaves 0, which f_strActualizar then writes back as 0 rather than null.
        ''' </summary>
        Public Property a_int_orden As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("doc_estadoTipoDocumento")
            s_cargar(p_int_id)
        End Sub

        Public Shared Function f_dttdoc_estadoTipoDocumentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("doc_estadoTipoDocumento", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
