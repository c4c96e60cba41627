Namespace samm_datos
    ''' <summary>Reads any table or view by name.</summary>
    Public Class tablas

        ''' <summary>The rows of that table or view that meet the filter, with those columns (SQL written by the caller).</summary>
        Public Shared Function f_dtt_tablasIDAE(ByVal p_str_tabla As String, ByVal p_str_columnas As String, ByVal p_str_filtro As String) As DataTable
            Return conexion.f_dtt_consultar("select " & IIf(p_str_columnas = "", "*", p_str_columnas) & " from [" & p_str_tabla & "] where (" & IIf(p_str_filtro = "", "1=1", p_str_filtro) & ")")
        End Function

    End Class
End Namespace
