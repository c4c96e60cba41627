Namespace samm_datos
    Public Class cat_catalogo_equipo
        Inherits registro

        Public Property a_int_id_familia As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("cat_catalogo_equipo")
            ' An id with no row leaves a_int_id_familia at 0, and a null column also leaves it
            ' unset.
            s_cargar(p_int_id)
        End Sub
    End Class
End Namespace
