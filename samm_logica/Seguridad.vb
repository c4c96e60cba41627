''' <summary>What a role may do, from the role permissions table (seg_permiso: pagina, accion).</summary>
Public Class Seguridad

    Private a_dtt_permisos As DataTable

    ''' <summary>Loads the active permissions of the role.</summary>
    Public Sub s_setPermisos(ByVal p_int_rol As Integer)
        a_dtt_permisos = conexion.f_dtt_consultar("select pagina, accion from seg_permiso where active=1 and id_rol=@p0", p_int_rol)
    End Sub

    ''' <summary>True when the loaded role may do that action on that page.</summary>
    Public Function f_bln_tienePermiso(ByVal p_str_pagina As String, ByVal p_str_accion As String) As Boolean
        Return a_dtt_permisos IsNot Nothing AndAlso a_dtt_permisos.Select("pagina='" & p_str_pagina.Replace("'", "''") & "' and accion='" & p_str_accion.Replace("'", "''") & "'").Length > 0
    End Function

    ''' <summary>True when the role may do that toolbar action (e.g. adjuntarArchivo) on that page.</summary>
    Public Function f_bol_tienePermisoArchivosDeBarraHerramientas(ByVal p_int_rol As Integer, ByVal p_str_pagina As String, ByVal p_str_accion As String) As Boolean
        s_setPermisos(p_int_rol)
        Return f_bln_tienePermiso(p_str_pagina, p_str_accion)
    End Function

End Class
