Namespace samm_notificacion
    ''' <summary>Mail text helpers.</summary>
    Public Class Correo

        ''' <summary>
        ''' The text with each [column] replaced by that column of the table's first row
        ''' ("*" = every column, else a comma list of the columns to use). Unknown names stay.
        ''' </summary>
        Public Shared Function f_str_reemplazarTextoXDatos(ByVal p_str_texto As String, ByVal p_dtt As DataTable, ByVal p_str_columnas As String) As String
            If p_dtt Is Nothing OrElse p_dtt.Rows.Count = 0 Then Return p_str_texto
            For Each l_dtc As DataColumn In p_dtt.Columns
                If p_str_columnas = "*" OrElse ("," & p_str_columnas & ",").Contains("," & l_dtc.ColumnName & ",") Then
                    p_str_texto = Replace(p_str_texto, "[" & l_dtc.ColumnName & "]", p_dtt.Rows(0)(l_dtc).ToString(), , , CompareMethod.Text)
                End If
            Next
            Return p_str_texto
        End Function

    End Class
End Namespace
