Namespace samm_datos
    Public Class doc_subtipoDocumento
        Inherits registro

        Public Property a_int_id_tipoDocumento As Integer
        ''' <summary>
        ''' Maps to column subtipoDocumento_codigo; a null leaves Nothing, which f_strActualizar
        ''' writes back as null.
        ''' </summary>
        Public Property a_str_subtipoDocumento_codigo As String

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("doc_subtipoDocumento")
            s_cargar(p_int_id)
        End Sub
    End Class
End Namespace
