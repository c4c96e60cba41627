Namespace samm_datos
    Public Class seg_usuario
        Inherits registro

        ''' <summary>
        ''' Maps to column email; both strings stay Nothing when the id has no row.
        ''' </summary>
        Public Property a_str_email As String
        Public Property a_str_nombre As String

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("seg_usuario")
            s_cargar(p_int_id)
        End Sub

        Public Shared Function f_dttseg_usuarios(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("seg_usuario", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
