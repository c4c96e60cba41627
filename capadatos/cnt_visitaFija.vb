Namespace samm_datos
    ''' <summary>List only: the rows of view_cnt_visitaFija.</summary>
    Public Class cnt_visitaFija
        Inherits registro

        Private Sub New()
            MyBase.New("cnt_visitaFija")
        End Sub

        ''' <summary>
        ''' An empty company string matches every company; "1,2" keeps rows whose eid is 1 or 2,
        ''' since ',1,2,' is searched for ',eid,', so eid 12 is left out.
        ''' </summary>
        Public Shared Function f_dttcnt_visitaFijas(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("cnt_visitaFija", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
