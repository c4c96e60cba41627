Namespace samm_datos
    ''' <summary>A stored file of a record (table + idObjeto), its content in archivoBinario.</summary>
    Public Class gen_archivo
        Inherits registro

        Private a_int_eid As Integer

        Public Property a_str_archivo As String
        Public Property a_str_archivo_codigo As String
        Public Property a_str_tabla As String
        Public Property a_int_idObjeto As Integer
        Public Property a_str_descripcion As String
        Public Property a_str_archivoBinario As Byte()
        Public Property a_bol_esPrincipal As Boolean
        Public Property a_str_link As String

        ''' <summary>A new row, not yet stored, for that company.</summary>
        Public Sub New(ByVal p_int_eid As Integer)
            MyBase.New("gen_archivo")
            a_int_eid = p_int_eid
        End Sub

        ''' <summary>Inserts the row in the given company (the one of New when empty). Returns "" when done, else the error.</summary>
        Public Function f_strInsertar(ByVal p_str_licencia As String, ByVal p_str_empresa As String, ByVal p_trn As System.Data.Common.DbTransaction) As String
            Return f_str_insertarFila(If(String.IsNullOrEmpty(p_str_empresa), CStr(a_int_eid), p_str_empresa))
        End Function

        Public Shared Function f_dttgen_archivos(ByVal p_str_filtro As String, Optional ByVal p_str_orden As String = "", Optional ByVal p_str_columnas As String = "", Optional ByVal p_str_empresa As String = "") As DataTable
            Return f_dtt_lista("gen_archivo", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function
    End Class
End Namespace
