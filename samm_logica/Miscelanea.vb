''' <summary>Small helpers shared by the pages and this library.</summary>
Public Module Miscelanea

    ''' <summary>The values of one column of every row, joined by the separator, e.g. "3,5,9".</summary>
    Public Function f_str_campoToComas(ByVal p_dtt As DataTable, ByVal p_str_campo As String, ByVal p_str_separador As String) As String
        Return String.Join(p_str_separador, p_dtt.Rows.Cast(Of DataRow).Select(Function(l_dtr) l_dtr(p_str_campo).ToString()))
    End Function

    ''' <summary>
    ''' SQL condition: the row's eid is one of the companies held by parameter @p&lt;n&gt;
    ''' ("1" or "1,2"); an empty value lets every company through.
    ''' </summary>
    Friend Function f_str_condicionEmpresa(ByVal p_int_parametro As Integer) As String
        Return "(@p{0}='' or instr(','||@p{0}||',', ','||eid||',')>0)".Replace("{0}", p_int_parametro.ToString())
    End Function

End Module
