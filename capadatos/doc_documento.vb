Namespace samm_datos
    Public Class doc_documento
        Inherits registro

        ''' <summary>
        ''' Maps to column id, so s_cargar fills it; f_strActualizar skips it in the set list but
        ''' keys its where clause on it rather than on the id passed to New, and an id with no row
        ''' leaves it 0.
        ''' </summary>
        Public Property a_int_id As Integer
        Public Property a_int_id_tipodocumento As Integer
        Public Property a_int_id_subtipoDocumento As Integer
        Public Property a_int_id_estadoTipoDocumento As Integer
        Public Property a_int_id_documento As Integer
        Public Property a_int_id_usuario_enUso As Integer
        Public Property a_int_id_moneda As Integer
        Public Property a_dbl_trm As Double
        Public Property a_int_id_tercero_cliente As Integer
        Public Property a_int_id_tercero_proveedor As Integer
        Public Property a_int_id_motivoestado As Integer
        ''' <summary>
        ''' Only the underscore ending the a_dat_ prefix splits the name, so this maps to column
        ''' fechaSugerida_fh.
        ''' </summary>
        Public Property a_dat_fechaSugerida_fh As Date

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("doc_documento")
            s_cargar(p_int_id)
        End Sub

        Public Shared Function f_dttdoc_documentos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("doc_documento", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
