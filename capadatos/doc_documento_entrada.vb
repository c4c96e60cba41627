Namespace samm_datos
    Public Class doc_documento_entrada
        Inherits registro

        Public Property a_int_id_sucursal As Integer
        Public Property a_int_id_usuario_recibe As Integer
        Public Property a_int_id_tercero_transportador As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("doc_documento_entrada")
            ' No a_int_id is declared, so f_strActualizar updates the row of the id given here,
            ' even when that id had no row.
            s_cargar(p_int_id)
        End Sub
    End Class
End Namespace
