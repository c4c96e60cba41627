Namespace samm_datos
    Public Class doc_documento_ot
        Inherits registro

        ''' <summary>
        ''' Maps to column id and decides which row f_strActualizar writes; when the id has no row
        ''' it stays 0.
        ''' </summary>
        Public Property a_int_id As Integer
        Public Property a_int_id_equipo As Integer
        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_usuario_coordinador As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("doc_documento_ot")
            s_cargar(p_int_id)
        End Sub

        Public Shared Function f_dttdoc_documento_otes(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            ' A non-empty order is appended as "order by" text after the company condition; an
            ' empty filter becomes 1=1.
            Return f_dtt_lista("doc_documento_ot", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
