''' <summary>Rental rules: a document belongs to a rental through an equ_trazabilidad row.</summary>
Public Class doc_Alquiler

    ''' <summary>True when an active equ_trazabilidad row links the document to a rental, whose id then comes back in p_int_idAlquiler.</summary>
    Public Shared Function f_bol_perteneceAUnAlquiler(ByVal p_int_idDoc As Integer, ByRef p_int_idAlquiler As Integer) As Boolean
        Dim l_dtt As DataTable = conexion.f_dtt_consultar("select [id_documento.alquiler] from equ_trazabilidad where active=1 and [id_documento.alquiler]>0 and id_documento=@p0 order by id", p_int_idDoc)
        If l_dtt.Rows.Count = 0 Then Return False
        p_int_idAlquiler = CInt(l_dtt.Rows(0)(0))
        Return True
    End Function

    ''' <summary>The other active documents of the document's rental, for the company (none when it has no rental).</summary>
    Public Shared Function f_dtt_docsEnAlquiler(ByVal p_int_idDoc As Integer, ByVal p_str_empresa As String) As DataTable
        Dim l_int_alquiler As Integer = 0
        f_bol_perteneceAUnAlquiler(p_int_idDoc, l_int_alquiler)
        Return conexion.f_dtt_consultar("select * from doc_documento where active=1 and id<>@p0 and id in (select id_documento from equ_trazabilidad where active=1 and [id_documento.alquiler]=@p1 and @p1>0) and " & conexion.f_str_condicionEmpresa(2), p_int_idDoc, l_int_alquiler, p_str_empresa)
    End Function

    ''' <summary>
    ''' The rental's active reserved (RES) detail of that equipment is no longer active. Returns "".
    ''' p_bol_opcion is passed by the callers (False) and not read.
    ''' </summary>
    Public Shared Function f_str_eliminarEquipoReservado(ByVal p_int_idEquipo As Integer, ByVal p_int_idAlquiler As Integer, ByVal p_bol_opcion As Boolean, ByVal p_str_empresa As String, ByVal p_int_idUsuario As Integer, ByVal p_str_licencia As String) As String
        conexion.f_int_ejecutar("update equ_detalleAlquiler set active=0 where active=1 and detallealquiler_codigo='RES' and [id_documento.alquiler]=@p0 and id_equipo=@p1 and " & conexion.f_str_condicionEmpresa(2), p_int_idAlquiler, p_int_idEquipo, p_str_empresa)
        Return ""
    End Function

End Class
