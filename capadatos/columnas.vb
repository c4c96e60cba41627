Namespace samm_datos
    ''' <summary>Facts about a table's columns.</summary>
    Public Class columnas

        ''' <summary>The declared size of a column, e.g. varchar(500) gives 500 (-1 when it has none).</summary>
        Public Shared Function f_int_tamanoColumna(ByVal p_str_tabla As String, ByVal p_str_columna As String) As Integer
            Return conexion.f_dtt_consultar("select [" & p_str_columna & "] from [" & p_str_tabla & "] where 0=1").Columns(0).MaxLength
        End Function

    End Class
End Namespace
