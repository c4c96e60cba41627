''' <summary>Liquidation of a rental.</summary>
Public Interface ILiquidacionAlquiler
    ''' <summary>The rental details that document liquidated are free again. Returns "" when done.</summary>
    Function f_str_cancelarLiquidacion(ByVal p_int_idDoc As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_empresa As String) As String
End Interface

''' <summary>Gives the program's own rental liquidation.</summary>
Public Class FabricaLiquidacionAlquiler
    Public Shared Function f_obj_liquidacionAlquiler() As ILiquidacionAlquiler
        Return New LiquidacionAlquiler()
    End Function
End Class

''' <summary>Rental liquidation on equ_detalleAlquiler ([id_documento.liquidacion], 0 = not liquidated).</summary>
Friend Class LiquidacionAlquiler
    Implements ILiquidacionAlquiler

    ''' <summary>The active details of the company ("1" or "1,2") that the document liquidated get [id_documento.liquidacion] = 0.</summary>
    Public Function f_str_cancelarLiquidacion(ByVal p_int_idDoc As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_empresa As String) As String Implements ILiquidacionAlquiler.f_str_cancelarLiquidacion
        conexion.f_int_ejecutar("update equ_detalleAlquiler set [id_documento.liquidacion]=0 where active=1 and [id_documento.liquidacion]=@p0 and " & conexion.f_str_condicionEmpresa(1), p_int_idDoc, p_str_empresa)
        Return ""
    End Function
End Class
