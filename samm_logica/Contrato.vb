''' <summary>Contract rules.</summary>
Public Class Contrato

    ''' <summary>The active fixed visits that point at the work order no longer do. Returns "".</summary>
    Public Shared Function f_str_desasociarOTVisitas(ByVal p_int_idDoc As Integer, ByVal p_str_empresa As String, ByVal p_int_idUsuario As Integer) As String
        conexion.f_int_ejecutar("update cnt_visitaFija set [id_documento.ot]=0 where active=1 and [id_documento.ot]=@p0 and " & conexion.f_str_condicionEmpresa(1), p_int_idDoc, p_str_empresa)
        Return ""
    End Function

End Class
