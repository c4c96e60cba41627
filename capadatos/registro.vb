Imports System.Reflection
Imports System.Data.Common

Namespace samm_datos
    ''' <summary>
    ''' A row of a table as an object. Each public property named a_&lt;type&gt;_&lt;column&gt; is
    ''' loaded from and saved to that column, e.g. a_int_id_documento to id_documento.
    ''' </summary>
    Public MustInherit Class registro

        Private a_str_tabla As String
        ''' <summary>The id the row was loaded with, for records that declare no a_int_id.</summary>
        Private a_int_idFila As Integer

        Protected Sub New(ByVal p_str_tabla As String)
            a_str_tabla = p_str_tabla
        End Sub

        ''' <summary>Loads the row of that id; an id with no row leaves the defaults.</summary>
        Protected Sub s_cargar(ByVal p_int_id As Integer)
            a_int_idFila = p_int_id
            Dim l_dtt As DataTable = conexion.f_dtt_consultar("select * from [" & a_str_tabla & "] where id=@p0", p_int_id)
            If l_dtt.Rows.Count = 0 Then Return
            For Each l_pro As PropertyInfo In f_pro_columnas(l_dtt.Columns)
                Dim l_obj As Object = l_dtt.Rows(0)(f_str_columna(l_pro))
                If Not IsDBNull(l_obj) Then
                    l_pro.SetValue(Me, If(l_pro.PropertyType Is GetType(Byte()), l_obj, Convert.ChangeType(l_obj, l_pro.PropertyType)), Nothing)
                End If
            Next
        End Sub

        Private Shared Function f_str_columna(ByVal p_pro As PropertyInfo) As String
            Return p_pro.Name.Substring(p_pro.Name.IndexOf("_"c, 2) + 1)
        End Function

        ''' <summary>The properties of this record whose column the table has.</summary>
        Private Function f_pro_columnas(ByVal p_dcc As DataColumnCollection) As List(Of PropertyInfo)
            Dim l_lst As New List(Of PropertyInfo)
            For Each l_pro As PropertyInfo In Me.GetType().GetProperties()
                If l_pro.Name.StartsWith("a_") AndAlso l_pro.CanWrite AndAlso p_dcc.Contains(f_str_columna(l_pro)) Then l_lst.Add(l_pro)
            Next
            Return l_lst
        End Function

        Private Function f_dcc_columnasTabla() As DataColumnCollection
            Return conexion.f_dtt_consultar("select * from [" & a_str_tabla & "] where 0=1").Columns
        End Function

        ''' <summary>Saves every property on the row of its id. Returns "" when done, else the error.</summary>
        Public Function f_strActualizar(ByVal p_trn As DbTransaction) As String
            Try
                Dim l_str_sql As String = ""
                Dim l_obj_valores As New List(Of Object)
                For Each l_pro As PropertyInfo In f_pro_columnas(f_dcc_columnasTabla())
                    If f_str_columna(l_pro) = "id" Then Continue For
                    l_str_sql &= IIf(l_str_sql = "", "", ",") & "[" & f_str_columna(l_pro) & "]=@p" & l_obj_valores.Count
                    l_obj_valores.Add(l_pro.GetValue(Me, Nothing))
                Next
                Dim l_pro_id As PropertyInfo = Me.GetType().GetProperty("a_int_id")
                l_obj_valores.Add(If(l_pro_id Is Nothing, a_int_idFila, l_pro_id.GetValue(Me, Nothing)))
                conexion.f_int_ejecutar("update [" & a_str_tabla & "] set " & l_str_sql & " where id=@p" & (l_obj_valores.Count - 1), l_obj_valores.ToArray())
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>Inserts the row with every property but the id, in that company. Returns "" when done.</summary>
        Protected Function f_str_insertarFila(ByVal p_str_empresa As String) As String
            Try
                Dim l_str_columnas As String = "eid"
                Dim l_str_valores As String = "@p0"
                Dim l_obj_valores As New List(Of Object) From {p_str_empresa}
                For Each l_pro As PropertyInfo In f_pro_columnas(f_dcc_columnasTabla())
                    If f_str_columna(l_pro) = "id" Or f_str_columna(l_pro) = "eid" Then Continue For
                    l_str_columnas &= ",[" & f_str_columna(l_pro) & "]"
                    l_str_valores &= ",@p" & l_obj_valores.Count
                    l_obj_valores.Add(l_pro.GetValue(Me, Nothing))
                Next
                conexion.f_int_ejecutar("insert into [" & a_str_tabla & "] (" & l_str_columnas & ") values (" & l_str_valores & ")", l_obj_valores.ToArray())
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' The rows of view_&lt;table&gt; that meet the filter, in that order, with those columns
        ''' (all when empty) and, when a company list is given, only that company's rows. The
        ''' filter, order and columns are SQL written by the caller.
        ''' </summary>
        Protected Shared Function f_dtt_lista(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Dim l_str_sql As String = "select " & IIf(p_str_columnas = "", "*", p_str_columnas) & " from [view_" & p_str_tabla & "] where (" & IIf(p_str_filtro = "", "1=1", p_str_filtro) & ") and " & conexion.f_str_condicionEmpresa(0)
            If p_str_orden <> "" Then l_str_sql &= " order by " & p_str_orden
            Return conexion.f_dtt_consultar(l_str_sql, p_str_empresa)
        End Function

    End Class
End Namespace
