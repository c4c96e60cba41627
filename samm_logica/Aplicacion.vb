''' <summary>Application-wide settings and reads.</summary>
Public Class Aplicacion

    ''' <summary>The value of the active gen_config row of that name and module for the company, or "".</summary>
    Public Shared Function f_str_parametroGeneral(ByVal p_str_nombre As String, ByVal p_str_modulo As String, ByVal p_str_empresa As String) As String
        Dim l_dtt As DataTable = conexion.f_dtt_consultar("select valor from gen_config where active=1 and config=@p0 and modulo=@p1 and " & conexion.f_str_condicionEmpresa(2) & " order by eid", p_str_nombre, p_str_modulo, p_str_empresa)
        Return If(l_dtt.Rows.Count = 0, "", l_dtt.Rows(0)("valor").ToString())
    End Function

    ''' <summary>The version of this library, e.g. "1.0.0.0" (keeps browsers from caching old scripts).</summary>
    Public Shared Function f_str_version() As String
        Return GetType(Aplicacion).Assembly.GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' Those columns of the rows of a table that meet the filter, for the company. Table,
    ''' filter and columns are SQL given by the caller.
    ''' </summary>
    Public Shared Function f_dtt_datosXtabla(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
        Return conexion.f_dtt_consultar("select " & p_str_columnas & " from [" & p_str_tabla & "] where (" & IIf(p_str_filtro = "", "1=1", p_str_filtro) & ") and " & conexion.f_str_condicionEmpresa(0), p_str_empresa)
    End Function

End Class
