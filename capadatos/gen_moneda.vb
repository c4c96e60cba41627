Namespace samm_datos
    Public Class gen_moneda
        Inherits registro

        ''' <summary>
        ''' A null cambio leaves 0.0, and an update writes that 0 back.
        ''' </summary>
        Public Property a_dbl_cambio As Double

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("gen_moneda")
            s_cargar(p_int_id)
        End Sub
    End Class
End Namespace
