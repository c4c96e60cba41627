Namespace samm_datos
    ''' <summary>List only: the rows of view_rep_reporte_categoria.</summary>
    Public Class rep_reporte_categoria
        Inherits registro

        ''' <summary>
        ''' Needed because registro has no parameterless constructor; being Private, it stops any
        ''' instance, so rows are read only through the shared list.
        ''' </summary>
        Private Sub New()
            MyBase.New("rep_reporte_categoria")
        End Sub

        Public Shared Function f_dttrep_reporte_categorias(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("rep_reporte_categoria", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
