Namespace Resources
    ''' <summary>
    ''' The global resource res_controles as ASP.NET exposes it to code (App_GlobalResources/res_controles.resx):
    ''' one read-only Shared property a key.
    ''' </summary>
    Public Class res_controles
        Public Shared ReadOnly Property seleccione As String
            Get
                Return samm_web.web.f_str_textoDesdeArchivoRecurso("res_controles", "seleccione")
            End Get
        End Property
    End Class
End Namespace
