Namespace samm_datos
    Public Class equ_equipo
        Inherits registro

        ''' <summary>
        ''' Maps to column id_catalogo_equipo: the name is split after the underscore that ends
        ''' a_int_.
        ''' </summary>
        Public Property a_int_id_catalogo_equipo As Integer

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("equ_equipo")
            s_cargar(p_int_id)
        End Sub
    End Class
End Namespace
