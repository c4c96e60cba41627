Imports System.Configuration
Imports System.Web

''' <summary>
''' What the pages ask of the running site: the signed-in user, company and role kept in the session,
''' the global resource texts and the settings of the configuration file.
''' </summary>
Public Module web

    ''' <summary>The text of that key in the global resource file (App_GlobalResources), "" when missing.</summary>
    Public Function f_str_textoDesdeArchivoRecurso(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
        Return Convert.ToString(HttpContext.GetGlobalResourceObject(p_str_archivo, p_str_clave))
    End Function

    ''' <summary>The company of the session, for filters "eid in (...)"; the table name does not change it.</summary>
    Public Function f_str_empresaActual(Optional ByVal p_str_tabla As String = "") As String
        Return Convert.ToString(HttpContext.Current.Session("eid"))
    End Function

    ''' <summary>The user of the session.</summary>
    Public Function f_int_usuarioActual() As Integer
        Return CInt(HttpContext.Current.Session("id_usuario"))
    End Function

    ''' <summary>The role of the session's user.</summary>
    Public Function f_str_rolActual() As String
        Return Convert.ToString(HttpContext.Current.Session("id_rol"))
    End Function

    ''' <summary>The licence text of the configuration file (empty here); nothing checks it.</summary>
    Public Function f_str_licencia(Optional ByVal p_bol As Boolean = False) As String
        Return Convert.ToString(ConfigurationManager.AppSettings("licencia"))
    End Function

    ''' <summary>The site's address from the current request: scheme://host:port plus the application path, no trailing "/".</summary>
    Public Function f_str_sitioWeb() As String
        Dim l_req As HttpRequest = HttpContext.Current.Request
        Return l_req.Url.GetLeftPart(UriPartial.Authority) & l_req.ApplicationPath.TrimEnd("/"c)
    End Function

    ''' <summary>The largest attachment in bytes (setting "tamanoMaximoArchivo"), 0 when not set.</summary>
    Public Function f_int_tamanoMaximoArchivo() As Integer
        Dim l_str As String = ConfigurationManager.AppSettings("tamanoMaximoArchivo")
        Return If(String.IsNullOrEmpty(l_str), 0, CInt(l_str))
    End Function

End Module
