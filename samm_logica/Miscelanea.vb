''' <summary>Small helpers shared by the pages.</summary>
Public Module Miscelanea

    ''' <summary>The values of one column of every row, joined by the separator, e.g. "3,5,9".</summary>
    Public Function f_str_campoToComas(ByVal p_dtt As DataTable, ByVal p_str_campo As String, ByVal p_str_separador As String) As String
        Return String.Join(p_str_separador, p_dtt.Rows.Cast(Of DataRow).Select(Function(l_dtr) l_dtr(p_str_campo).ToString()))
    End Function

End Module
