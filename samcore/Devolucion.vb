''' <summary>Returns the elements of a rental.</summary>
Public Interface IDevolucion
    ''' <summary>The rental's delivered elements of the credit note's catalogue items are returned on that date. Returns "" when done.</summary>
    Function f_str_devolverElementos(ByVal p_int_idDoc As Integer, ByVal p_int_idAlquiler As Integer, ByVal p_dat_fecha As Date, ByVal p_int_idUsuario As Integer, ByVal p_str_empresa As String, ByVal p_str_licencia As String) As String
End Interface

''' <summary>Gives the program's own return of rental elements.</summary>
Public Class FabricaDevolucion
    Public Shared Function f_obj_obtenerDevolucion() As IDevolucion
        Return New Devolucion()
    End Function
End Class

''' <summary>Returns rental details: equ_detalleAlquiler rows go from ENT (delivered) to DEV (returned).</summary>
Friend Class Devolucion
    Implements IDevolucion

    ''' <summary>
    ''' The rental's active ENT details of the catalogue items on the credit note's active items,
    ''' in the company ("1" or "1,2"), become DEV with that return date and the credit note.
    ''' </summary>
    Public Function f_str_devolverElementos(ByVal p_int_idDoc As Integer, ByVal p_int_idAlquiler As Integer, ByVal p_dat_fecha As Date, ByVal p_int_idUsuario As Integer, ByVal p_str_empresa As String, ByVal p_str_licencia As String) As String Implements IDevolucion.f_str_devolverElementos
        conexion.f_int_ejecutar("update equ_detalleAlquiler set detallealquiler_codigo='DEV', fecha_devolucion=@p0, [id_documento.devolucion]=@p1 where active=1 and detallealquiler_codigo='ENT' and [id_documento.alquiler]=@p2 and id_catalogo in (select id_catalogo from doc_itemDocumento where active=1 and id_documento=@p1) and " & conexion.f_str_condicionEmpresa(3), p_dat_fecha, p_int_idDoc, p_int_idAlquiler, p_str_empresa)
        Return ""
    End Function
End Class
