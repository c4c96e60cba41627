Namespace samm_datos
    ''' <summary>List only: the rows of view_equ_trazabilidad.</summary>
    Public Class equ_trazabilidad
        Inherits registro

        Private Sub New()
            MyBase.New("equ_trazabilidad")
        End Sub

        ''' <summary>
        ''' A single company such as "3" matches eid 3 only: ',3,' is found in ',3,' but ',13,' is
        ''' not, so eid 13 is left out.
        ''' </summary>
        Public Shared Function f_dttequ_trazabilidades(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("equ_trazabilidad", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
