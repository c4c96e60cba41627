''' <summary>
''' The pop-up that hosts a component: the host page sets it and it keeps the parameter the
''' component was opened with.
''' </summary>
Public Class pop
    Public Property a_str_parametro As String = ""
End Class

''' <summary>
''' Base of the pop-up user controls: the record they work on, the parameter they are opened with,
''' the Aceptar event for the host, and the file and state helpers they share.
''' </summary>
Public Class Componente
    Inherits System.Web.UI.UserControl

    ''' <summary>Raised when the component finished its work; the host reloads what changed.</summary>
    Public Event Aceptar(ByVal sender As Object, ByVal e As CommandEventArgs)

    ''' <summary>The pop-up hosting this component; the host sets it.</summary>
    Public Property a_obj_pop As pop = New pop()

    ''' <summary>The record of the component, kept across postbacks (0 when not set).</summary>
    Public Property a_int_idRegistro() As Integer
        Get
            Return CInt(ViewState("a_int_idRegistro"))
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idRegistro") = value
        End Set
    End Property

    ''' <summary>Opens the component with that parameter; the pop-up keeps it.</summary>
    Public Overridable Sub s_establecerParametro(ByVal p_str As String)
        a_obj_pop.a_str_parametro = p_str
    End Sub

    ''' <summary>Raises Aceptar for the host.</summary>
    Protected Sub OnAceptar(ByVal sender As Object, ByVal e As CommandEventArgs)
        RaiseEvent Aceptar(sender, e)
    End Sub

    ''' <summary>An empty table with the columns the file lists bind to.</summary>
    Private Shared Function f_dtt_archivos() As DataTable
        Dim l_dtt As New DataTable
        l_dtt.Columns.Add("archivo", GetType(String))
        l_dtt.Columns.Add("link", GetType(String))
        Return l_dtt
    End Function

    ''' <summary>
    ''' The files of a folder given relative to the page (e.g. "../../archivos/equ_equipo/5"):
    ''' archivo is the name, link the same relative path plus the name. No folder, no rows.
    ''' </summary>
    Public Shared Function f_dtt_archivosXcarpeta(ByVal p_str_ruta As String) As DataTable
        Dim l_dtt As DataTable = f_dtt_archivos()
        Dim l_str_carpeta As String = System.Web.HttpContext.Current.Server.MapPath(p_str_ruta)
        If System.IO.Directory.Exists(l_str_carpeta) Then
            For Each l_str_archivo As String In System.IO.Directory.GetFiles(l_str_carpeta)
                Dim l_str_nombre As String = System.IO.Path.GetFileName(l_str_archivo)
                l_dtt.Rows.Add(l_str_nombre, p_str_ruta.TrimEnd("/"c) & "/" & l_str_nombre)
            Next
        End If
        Return l_dtt
    End Function

    ''' <summary>
    ''' The active files stored (gen_archivo) for that table and object: archivo is the name, link its
    ''' address in archivos/temp/ of the site (s_validarArchivosEnTemporal writes it there), and id the row.
    ''' </summary>
    Public Shared Function f_dtt_archivosXTabla(ByVal p_str_tabla As String, ByVal p_int_id As Integer) As DataTable
        Dim l_dtt As DataTable = f_dtt_archivos()
        l_dtt.Columns.Add("id", GetType(Integer))
        Dim l_dtt_filas As DataTable = capadatos.samm_datos.conexion.f_dtt_consultar("select id, archivo from gen_archivo where active=1 and tabla=@p0 and idObjeto=@p1 order by id", p_str_tabla, p_int_id)
        For Each l_dtr As DataRow In l_dtt_filas.Rows
            l_dtt.Rows.Add(l_dtr("archivo"), samm_web.web.f_str_sitioWeb() & "/archivos/temp/" & l_dtr("archivo"), l_dtr("id"))
        Next
        s_validarArchivosEnTemporal(l_dtt)
        Return l_dtt
    End Function

    ''' <summary>Writes each file of a f_dtt_archivosXTabla table into archivos/temp/ when it is not there yet.</summary>
    Public Shared Sub s_validarArchivosEnTemporal(ByVal p_dtt As DataTable)
        Dim l_str_temp As String = System.Web.HttpContext.Current.Server.MapPath("~/archivos/temp/")
        System.IO.Directory.CreateDirectory(l_str_temp)
        For Each l_dtr As DataRow In p_dtt.Rows
            Dim l_str_archivo As String = System.IO.Path.Combine(l_str_temp, CStr(l_dtr("archivo")))
            If Not System.IO.File.Exists(l_str_archivo) Then
                Dim l_dtt As DataTable = capadatos.samm_datos.conexion.f_dtt_consultar("select archivoBinario from gen_archivo where id=@p0", l_dtr("id"))
                If l_dtt.Rows.Count > 0 AndAlso Not IsDBNull(l_dtt.Rows(0)(0)) Then
                    System.IO.File.WriteAllBytes(l_str_archivo, CType(l_dtt.Rows(0)(0), Byte()))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stand-in for the report engine: writes the print format's name and the document's data as plain
    ''' text into archivos/temp/ and returns that file's path, the name after a "\".
    ''' </summary>
    Public Shared Function f_str_pathReporte(ByVal p_obj_doc As capadatos.samm_datos.doc_documento, ByVal p_int_idReporte As Integer) As String
        Dim l_str_temp As String = System.Web.HttpContext.Current.Server.MapPath("~/archivos/temp")
        System.IO.Directory.CreateDirectory(l_str_temp)
        Dim l_dtt_reporte As DataTable = capadatos.samm_datos.conexion.f_dtt_consultar("select reporte, reporte_codigo from rep_reporte where id=@p0", p_int_idReporte)
        Dim l_str_codigo As String = "reporte" & p_int_idReporte
        Dim l_str_texto As String = ""
        If l_dtt_reporte.Rows.Count > 0 Then
            If Convert.ToString(l_dtt_reporte.Rows(0)("reporte_codigo")) <> "" Then l_str_codigo = CStr(l_dtt_reporte.Rows(0)("reporte_codigo"))
            l_str_texto = Convert.ToString(l_dtt_reporte.Rows(0)("reporte")) & vbCrLf & vbCrLf
        End If
        Dim l_dtt_doc As DataTable = capadatos.samm_datos.conexion.f_dtt_consultar("select * from doc_documento where id=@p0", p_obj_doc.a_int_id)
        For Each l_dtr As DataRow In l_dtt_doc.Rows
            For Each l_dtc As DataColumn In l_dtt_doc.Columns
                l_str_texto &= l_dtc.ColumnName & ": " & Convert.ToString(l_dtr(l_dtc)) & vbCrLf
            Next
        Next
        Dim l_str_nombre As String = l_str_codigo & "_" & p_obj_doc.a_int_id & ".txt"
        System.IO.File.WriteAllText(System.IO.Path.Combine(l_str_temp, l_str_nombre), l_str_texto)
        Return l_str_temp & "\" & l_str_nombre
    End Function

    ''' <summary>
    ''' The states the document may move to from its current state, for its subtype and that role
    ''' (transitions of role 0 are for every role), in their order.
    ''' </summary>
    Public Shared Function f_dtt_estadosDocumentoActual(ByVal p_int_idDocumento As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_empresa As String, ByVal p_int_idRol As Integer) As DataTable
        Dim l_obj_doc As New capadatos.samm_datos.doc_documento(p_int_idDocumento, p_int_idUsuario)
        Return capadatos.samm_datos.conexion.f_dtt_consultar("select e.id, e.estadoTipoDocumento as estado, e.estadoTipoDocumento_codigo as codigo, e.color, e.orden, e.descripcion, e.afectaInventario, e.observacionesObligatorio, e.motivoObligatorio" &
            " from doc_estadoTipoDocumento e where e.active=1 and e.id in (select t.id_estadotipodocumento_destino from doc_estadotipodocumento_subtipodocumento t" &
            " where t.active=1 and t.id_subtipoDocumento=@p0 and t.id_estadotipodocumento=@p1 and (t.id_rol=0 or t.id_rol=@p2) and " & capadatos.samm_datos.conexion.f_str_condicionEmpresa(3) & ") order by e.orden, e.id", l_obj_doc.a_int_id_subtipoDocumento, l_obj_doc.a_int_id_estadoTipoDocumento, p_int_idRol, p_str_empresa)
    End Function

    ''' <summary>True when every catalogue item of the document's parent is among the document's own items.</summary>
    Public Shared Function f_bol_itemsPadreEnDocActual(ByVal p_obj_doc As capadatos.samm_datos.doc_documento, ByVal p_str_empresa As String) As Boolean
        Dim l_dtt As DataTable = capadatos.samm_datos.conexion.f_dtt_consultar("select count(*) from doc_itemDocumento p where p.active=1 and p.id_documento=@p0" &
            " and p.id_catalogo not in (select c.id_catalogo from doc_itemDocumento c where c.active=1 and c.id_documento=@p1)", p_obj_doc.a_int_id_documento, p_obj_doc.a_int_id)
        Return CInt(l_dtt.Rows(0)(0)) = 0
    End Function

End Class
