Namespace samm_datos
    Public Class cat_catalogo
        Inherits registro

        ''' <summary>
        ''' Loaded from column id_tipoCatalogo, the part of the name after the underscore that ends
        ''' the a_int_ prefix.
        ''' </summary>
        Public Property a_int_id_tipoCatalogo As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("cat_catalogo")
            s_cargar(p_int_id)
        End Sub
    End Class
End Namespace
