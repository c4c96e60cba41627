' Supports a user control for changing a document's state. It builds the notification recipient
' table from the people and entities tied to a document, and prepares the recipient items in
' dtl_correos. It also trims the state list by document type and sends state id-code pairs to
' client script. Other helpers list the states that require observations or a motive, resolve
' extra addresses from notification rules, and turn an error string into a list of affected
' documents. s_mostrarNombre and s_agregarCorreoaLista only act on items already in dtl_correos,
' so they have effect only after that list has been data-bound.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports capadatos
Imports capadatos.samm_datos
Imports samm_logica
Imports samm_logica.samm_notificacion
Imports samm_web

Partial Public Class controles_doc_pop_cambiarEstado
    Inherits Componente

    ''' <summary>
    ''' Recipient list. Each item is expected to contain lbl_correo, lbl_tipodestinatario and
    ''' tbl_correos, which are looked up by those ids and used without a null check.
    ''' </summary>
    Protected WithEvents dtl_correos As Global.System.Web.UI.WebControls.DataList

    ''' <summary>
    ''' Docummentos afectados por recepcion un vez el estado del documento cambie manualmente
    ''' </summary>
    Private Function f_str_documentosAfectados(ByVal p_str_error As String) As String
        ' Only comma-separated entries containing "|" count, and the text before the first "|"
        ' must parse as an integer. For example, "12|x,abc,7|y,z|w" yields ",12,7": "abc" has no
        ' bar and "z" is not a number.
        Dim l_str_codigos As String = ""
        Dim l_str_texto As String = p_str_error
        For Each re In l_str_texto.Split(CType(",", Char()))
            If re.Contains("|") Then
                Dim l_int_codigo As Integer
                If Integer.TryParse(re.Split(CType("|", Char()))(0), l_int_codigo) Then
                    l_str_codigos &= "," & l_int_codigo
                End If
            End If
        Next
        Dim l_dtt_documentos As DataTable
        ' Substring(1) drops the leading comma. At least one entry must have parsed, because
        ' Substring(1) on an empty string throws. The result is used as an id list in the filter.
        l_dtt_documentos = doc_documento.f_dttdoc_documentos("id in (" & l_str_codigos.Substring(1) & ")", "", "id,documento,prefijo,documento_numero", web.f_str_empresaActual("doc_documento"))
        ' The same variable is reused as the output buffer.
        l_str_codigos = ""
        For Each drw As DataRow In l_dtt_documentos.Rows
            ' Each document becomes prefix, dash, number, then the document name with no
            ' separator, followed by an HTML break. For example, prefijo "OT", number 15 and name
            ' "Orden" give "OT-15Orden<br/>".
            l_str_codigos &= drw("prefijo") & "-" & drw("documento_numero") & drw("documento") & "<br/>"
        Next
        Return l_str_codigos
    End Function


    ''' <summary>
    ''' Returns a filtered copy of a states table by comparing each row's id with the state ids
    ''' resolved for the document type. Capacity hides the CER state, contract hides both CER and
    ''' APR, and request hides APR. Any other type gets an unfiltered copy. The passed table itself
    ''' is not changed, because only the view is filtered.
    ''' </summary>
    Private Function f_dtt_filtrarXTipoDocumento(ByRef p_dtt As DataTable, p_int_tipoDoc As enu_tipoDocumento) As DataTable
        Dim l_dtv As New DataView(p_dtt)
        'capacidad instalada
        If p_int_tipoDoc = enu_tipoDocumento.capacidad Then
            l_dtv.RowFilter = "id<>" & Documento.f_int_estadoDocumento("CER", p_int_tipoDoc, web.f_str_empresaActual("doc_tipodocumento"))
        End If
        'contrato
        If p_int_tipoDoc = enu_tipoDocumento.contrato Then
            Dim l_int_estadoCerrado As Integer = Documento.f_int_estadoDocumento("CER", p_int_tipoDoc, web.f_str_empresaActual("doc_tipodocumento"))
            Dim l_int_estadoAprobado As Integer = Documento.f_int_estadoDocumento("APR", p_int_tipoDoc, web.f_str_empresaActual("doc_tipodocumento"))
            ' Both ids are excluded with an AND, so a row survives only if it matches neither.
            l_dtv.RowFilter = "id<>" & l_int_estadoCerrado & " and id<> " & l_int_estadoAprobado
        End If
        'solicitud
        If p_int_tipoDoc = enu_tipoDocumento.solicitud Then
            l_dtv.RowFilter = "id<>" & Documento.f_int_estadoDocumento("APR", p_int_tipoDoc, web.f_str_empresaActual("doc_tipodocumento"))
        End If

        ' ToTable copies only the rows visible through the filter into a new table.
        Return l_dtv.ToTable
    End Function

    ''' <summary>
    ''' Builds a three-column string table (tipodestinatario, destinatario, correo) by appending
    ''' rows from several queries, each labelled with a resource text. Rows appear in append order:
    ''' document sources first, then the block chosen by the type of the document's subtype (1 to
    ''' 6). Any other type gets only the document sources. Duplicates are not removed, so one person
    ''' can appear under several labels.
    ''' </summary>
    Private Function f_dtt_tablaEmails(ByVal p_int_idRegistro As Integer) As DataTable
        Dim l_dtt_datos As New DataTable
        Dim l_dtc_destinatarioTipo, l_dtc_destinatario, l_dtc_correo As DataColumn

        'cargando informacion del documento
        Dim l_doc_documento As doc_documento = New doc_documento(p_int_idRegistro, web.f_int_usuarioActual)
        ' The subtype is loaded only to read its document type for the branch below.
        Dim l_doc_subtipodocumento As doc_subtipoDocumento = New doc_subtipoDocumento(l_doc_documento.a_int_id_subtipoDocumento, web.f_int_usuarioActual)

        'creando columnas y asignando a tabla
        l_dtc_destinatarioTipo = New DataColumn()
        l_dtc_destinatario = New DataColumn()
        l_dtc_correo = New DataColumn()

        ' These column names must match the names written in f_dtt_llenarTabla.
        l_dtc_destinatarioTipo.ColumnName = "tipodestinatario"
        l_dtc_destinatarioTipo.DataType = Type.GetType("System.String")
        l_dtt_datos.Columns.Add(l_dtc_destinatarioTipo)

        l_dtc_destinatario.ColumnName = "destinatario"
        l_dtc_destinatario.DataType = Type.GetType("System.String")
        l_dtt_datos.Columns.Add(l_dtc_destinatario)

        l_dtc_correo.ColumnName = "correo"
        l_dtc_correo.DataType = Type.GetType("System.String")
        l_dtt_datos.Columns.Add(l_dtc_correo)

        'contactos que interveninen 
        Dim l_dtt_contactos As DataTable
        Dim l_dtt_contactosClientes As DataTable
        Dim l_dtt_contactosProveedor As DataTable
        Dim l_dtt_tercero As DataTable
        Dim l_dtt_terceroCliente As DataTable

        ' Contacts linked to the document through the contact view, restricted to accesoActivo =
        ' 0.
        l_dtt_contactos = ter_contacto.f_dttter_contactos("accesoActivo = 0 and id in (select id_contacto as id from view_doc_documento_contacto where id_documento=" & l_doc_documento.a_int_id & ")", "", "contacto,email", web.f_str_empresaActual("ter_contacto"))
        l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactos, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosDocumento"))

        ' Contacts of the client third party whose user profile is marked paraCliente=1. The
        ' supplier query below uses the same rule.
        l_dtt_contactosClientes = ter_contacto.f_dttter_contactos("id_tercero=" & l_doc_documento.a_int_id_tercero_cliente & " and seg_usuario_id_perfil in (select id from seg_perfil where paraCliente=1)", "", "contacto,email", web.f_str_empresaActual("ter_contacto"))
        l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactosClientes, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosCliente"))

        l_dtt_contactosProveedor = ter_contacto.f_dttter_contactos("id_tercero=" & l_doc_documento.a_int_id_tercero_proveedor & " and seg_usuario_id_perfil in (select id from seg_perfil where paraCliente=1)", "", "contacto,email", web.f_str_empresaActual("ter_contacto"))
        l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactosProveedor, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosProveedor"))

        ' The third party's name is aliased as contacto so that f_dtt_llenarTabla can read every
        ' source through the same two columns.
        l_dtt_tercero = capadatos.samm_datos.ter_tercero.f_dttter_terceros("id=" & l_doc_documento.a_int_id_tercero_proveedor, "", "tercero as contacto,email", web.f_str_empresaActual("ter_tercero"))
        l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_tercero, web.f_str_textoDesdeArchivoRecurso("res_controles", "proveedor"))

        l_dtt_terceroCliente = capadatos.samm_datos.ter_tercero.f_dttter_terceros("id=" & l_doc_documento.a_int_id_tercero_cliente, "", "tercero as contacto,email", web.f_str_empresaActual("ter_tercero"))
        l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_terceroCliente, web.f_str_textoDesdeArchivoRecurso("res_controles", "cliente"))


        ' Type 1 branch: branch contacts, the branch itself and the request record, each taken
        ' from the request's branch.
        If l_doc_subtipodocumento.a_int_id_tipoDocumento = 1 Then 'solicitud
            Dim l_dtt_es As DataTable
            Dim l_dtt_contactosSucursal As DataTable
            Dim l_dtt_sucursal As DataTable

            Dim l_doc_documento_solicitud = New doc_documento_solicitud(l_doc_documento.a_int_id, web.f_int_usuarioActual)
            ' Email is requested with a capital E. DataRow lookup by column name ignores case when
            ' there is no conflicting column, so the "email" read in f_dtt_llenarTabla still finds
            ' it.
            l_dtt_contactosSucursal = ter_contacto.f_dttter_contactos("accesoActivo = 0 and id in (select id_contacto as id from view_ter_contacto_sucursal where id_sucursal=" & l_doc_documento_solicitud.a_int_id_sucursal & ")", "", "contacto, Email", web.f_str_empresaActual("ter_contacto"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactosSucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosSucursal"))
            l_dtt_sucursal = ter_sucursal.f_dttter_sucursales("id=" & l_doc_documento_solicitud.a_int_id_sucursal, "", "sucursal as contacto,Email", web.f_str_empresaActual("ter_sucursal"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_sucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "sucursal"))
            ' The request's own code is aliased as contacto, so the row shows the document code
            ' with its email.
            l_dtt_es = doc_documento_solicitud.f_dttdoc_documento_solicitudes("id=" & l_doc_documento_solicitud.a_int_id, "", "[doc_documento_solicitud_documento_codigo] as contacto, email", web.f_str_empresaActual("doc_documento.solicitud"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_es, web.f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_doc_documento_solicitud"))

        ElseIf l_doc_subtipodocumento.a_int_id_tipoDocumento = 2 Then 'ordenes de trabajo 
            Dim l_doc_documento_ot = New doc_documento_ot(l_doc_documento.a_int_id, web.f_int_usuarioActual)
            Dim l_dtt_ot As DataTable
            Dim l_dtt_usuarioProgramacion As DataTable
            Dim l_dtt_coordinador As DataTable
            Dim l_dtt_contactosSucursal As DataTable
            Dim l_dtt_sucursal As DataTable

            ' Type 2 branch: adds the coordinator user and every user found in the programming
            ' view for this order, before the branch and order rows.
            l_dtt_coordinador = seg_usuario.f_dttseg_usuarios("id=" & l_doc_documento_ot.a_int_id_usuario_coordinador, "", "nombre as contacto, email", web.f_str_empresaActual("seg_usuario"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_coordinador, web.f_str_textoDesdeArchivoRecurso("res_controles", "coordinadorServicio"))
            l_dtt_usuarioProgramacion = seg_usuario.f_dttseg_usuarios("id in (select id_usuario as id from view_ort_programacion where [id_documento.ot]=" & l_doc_documento_ot.a_int_id & ")", "", "nombre as contacto, email", web.f_str_empresaActual("seg_usuario"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_usuarioProgramacion, web.f_str_textoDesdeArchivoRecurso("res_controles", "tecnicosProgramados"))

            l_dtt_contactosSucursal = ter_contacto.f_dttter_contactos("accesoActivo = 0 and id in (select id_contacto as id from view_ter_contacto_sucursal where id_sucursal=" & l_doc_documento_ot.a_int_id_sucursal & ")", "", "contacto, Email", web.f_str_empresaActual("ter_contacto"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactosSucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosSucursal"))
            l_dtt_sucursal = ter_sucursal.f_dttter_sucursales("id=" & l_doc_documento_ot.a_int_id_sucursal, "", "sucursal as contacto,Email", web.f_str_empresaActual("ter_sucursal"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_sucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "sucursal"))


            ' The order's own code appears as the recipient name, labelled with the order page
            ' title.
            l_dtt_ot = doc_documento_ot.f_dttdoc_documento_otes("id=" & l_doc_documento_ot.a_int_id, "", "[doc_documento_ot_documento_codigo] as contacto, email", web.f_str_empresaActual("doc_documento_ot"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_ot, web.f_str_textoDesdeArchivoRecurso("res_tituloPagina", "forms_doc_documento_ot"))

        ElseIf l_doc_subtipodocumento.a_int_id_tipoDocumento = 3 Then 'requisicion
            ' Type 3 branch: adds only the branch contacts and the branch.
            Dim l_doc_documento_requisicion = New doc_documento_requisicion(l_doc_documento.a_int_id, web.f_int_usuarioActual)
            Dim l_dtt_contactosSucursal As DataTable
            Dim l_dtt_sucursal As DataTable

            l_dtt_contactosSucursal = ter_contacto.f_dttter_contactos("accesoActivo = 0 and id in (select id_contacto as id from view_ter_contacto_sucursal where id_sucursal=" & l_doc_documento_requisicion.a_int_id_sucursal & ")", "", "contacto, Email", web.f_str_empresaActual("ter_contacto"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactosSucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosSucursal"))
            l_dtt_sucursal = ter_sucursal.f_dttter_sucursales("id=" & l_doc_documento_requisicion.a_int_id_sucursal, "", "sucursal as contacto,Email", web.f_str_empresaActual("ter_sucursal"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_sucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "sucursal"))

        ElseIf l_doc_subtipodocumento.a_int_id_tipoDocumento = 4 Then 'cotizacion SC
            Dim l_doc_documento_cotizacion As doc_documento_cotizacion = New doc_documento_cotizacion(l_doc_documento.a_int_id, web.f_int_usuarioActual)
            Dim l_dtt_cotizaciones As DataTable
            Dim l_dtt_asesorcomercial As DataTable
            Dim l_dtt_contactosSucursal As DataTable
            Dim l_dtt_sucursal As DataTable

            ' Type 4 branch: the sales advisor user comes first, then the branch entries and the
            ' quotation record.
            l_dtt_asesorcomercial = seg_usuario.f_dttseg_usuarios("id=" & l_doc_documento_cotizacion.a_int_id_usuario_asesor, "", "nombre as contacto, email", web.f_str_empresaActual("seg_usuario"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_asesorcomercial, web.f_str_textoDesdeArchivoRecurso("res_controles", "asesorComercial"))

            l_dtt_contactosSucursal = ter_contacto.f_dttter_contactos("accesoActivo = 0 and id in (select id_contacto as id from view_ter_contacto_sucursal where id_sucursal=" & l_doc_documento_cotizacion.a_int_id_sucursal & ")", "", "contacto, Email", web.f_str_empresaActual("ter_contacto"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactosSucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosSucursal"))
            l_dtt_sucursal = ter_sucursal.f_dttter_sucursales("id=" & l_doc_documento_cotizacion.a_int_id_sucursal, "", "sucursal as contacto,Email", web.f_str_empresaActual("ter_sucursal"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_sucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "sucursal"))

            l_dtt_cotizaciones = doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("id=" & l_doc_documento_cotizacion.a_int_id, "", "[doc_documento_cotizacion_documento_codigo] as contacto, email", web.f_str_empresaActual("doc_documento.cotizacion"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_cotizaciones, web.f_str_textoDesdeArchivoRecurso("res_controles", "cotizacion"))

        ElseIf l_doc_subtipodocumento.a_int_id_tipoDocumento = 5 Then 'entradas
            ' Types 5 and 6 branches: branch contacts, branch, receiving user and transport third
            ' party, each loaded from the specific entry or exit document.
            Dim l_doc_documento_entrada As doc_documento_entrada = New doc_documento_entrada(l_doc_documento.a_int_id, web.f_int_usuarioActual)
            Dim l_dtt_contactosSucursal As DataTable
            Dim l_dtt_usuarioRecibe As DataTable
            Dim l_dtt_sucursal As DataTable

            l_dtt_contactosSucursal = ter_contacto.f_dttter_contactos("accesoActivo = 0 and id in (select id_contacto as id from view_ter_contacto_sucursal where id_sucursal=" & l_doc_documento_entrada.a_int_id_sucursal & ")", "", "contacto, Email", web.f_str_empresaActual("ter_contacto"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactosSucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosSucursal"))
            l_dtt_sucursal = ter_sucursal.f_dttter_sucursales("id=" & l_doc_documento_entrada.a_int_id_sucursal, "", "sucursal as contacto,Email", web.f_str_empresaActual("ter_sucursal"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_sucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "sucursal"))

            l_dtt_usuarioRecibe = seg_usuario.f_dttseg_usuarios("id=" & l_doc_documento_entrada.a_int_id_usuario_recibe, "", "nombre as contacto, email", web.f_str_empresaActual("seg_usuario"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_usuarioRecibe, web.f_str_textoDesdeArchivoRecurso("res_controles", "usuarioRecibe"))

            ' Reuses the outer l_dtt_tercero variable; the supplier and client rows were already
            ' copied into l_dtt_datos, so they are not lost.
            l_dtt_tercero = ter_tercero.f_dttter_terceros("id=" & l_doc_documento_entrada.a_int_id_tercero_transportador, "", "tercero as contacto, email", web.f_str_empresaActual("ter_tercero"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_tercero, web.f_str_textoDesdeArchivoRecurso("res_controles", "terceroTransportador"))

        ElseIf l_doc_subtipodocumento.a_int_id_tipoDocumento = 6 Then 'salidas
            Dim l_doc_documento_salida As doc_documento_salida = New doc_documento_salida(l_doc_documento.a_int_id, web.f_int_usuarioActual)
            Dim l_dtt_contactosSucursal As DataTable
            Dim l_dtt_usuarioRecibe As DataTable
            Dim l_dtt_sucursal As DataTable

            l_dtt_contactosSucursal = ter_contacto.f_dttter_contactos("accesoActivo = 0 and id in (select id_contacto as id from view_ter_contacto_sucursal where id_sucursal=" & l_doc_documento_salida.a_int_id_sucursal & ")", "", "contacto, Email", web.f_str_empresaActual("ter_contacto"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_contactosSucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "contactosSucursal"))
            l_dtt_sucursal = ter_sucursal.f_dttter_sucursales("id=" & l_doc_documento_salida.a_int_id_sucursal, "", "sucursal as contacto,Email", web.f_str_empresaActual("ter_sucursal"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_sucursal, web.f_str_textoDesdeArchivoRecurso("res_controles", "sucursal"))

            l_dtt_usuarioRecibe = seg_usuario.f_dttseg_usuarios("id=" & l_doc_documento_salida.a_int_id_usuario_recibe, "", "nombre as contacto, email", web.f_str_empresaActual("seg_usuario"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_usuarioRecibe, web.f_str_textoDesdeArchivoRecurso("res_controles", "usuarioRecibe"))

            l_dtt_tercero = ter_tercero.f_dttter_terceros("id=" & l_doc_documento_salida.a_int_id_tercero_transportador, "", "tercero as contacto, email", web.f_str_empresaActual("ter_tercero"))
            l_dtt_datos = f_dtt_llenarTabla(l_dtt_datos, l_dtt_tercero, web.f_str_textoDesdeArchivoRecurso("res_controles", "terceroTransportador"))
        End If

        Return l_dtt_datos
    End Function

    ''' <summary>
    ''' Copies each source row's contacto and email into a new row of p_dttTotal, stamped with the
    ''' given label. Rows are added to the passed table itself and that same table is returned. The
    ''' source must have both columns, and null values are copied as they are.
    ''' </summary>
    Private Function f_dtt_llenarTabla(ByVal p_dttTotal As DataTable, ByVal p_dttnueva As DataTable, ByVal p_str_tipodestinatario As String) As DataTable
        If p_dttnueva.Rows.Count > 0 Then
            For Each l_dtr As DataRow In p_dttnueva.Rows
                Dim l_dtr_nueva As DataRow
                l_dtr_nueva = p_dttTotal.NewRow
                l_dtr_nueva("tipodestinatario") = p_str_tipodestinatario
                l_dtr_nueva("destinatario") = l_dtr("contacto")
                l_dtr_nueva("correo") = l_dtr("email")
                p_dttTotal.Rows.Add(l_dtr_nueva)
            Next
        End If
        Return p_dttTotal
    End Function

    ''' <summary>
    ''' Hides the address and label of each recipient with an inline style, so only the name is
    ''' visible. Both values stay in the rendered markup.
    ''' </summary>
    Public Sub s_mostrarNombre()
        For Each l_itm As DataListItem In dtl_correos.Items
            Dim l_lbl_correo As Label
            Dim l_lbl_tipodestinatario As Label
            ' FindControl returns a Control, and assigning it to a Label relies on implicit
            ' conversion. If the control is missing, the style assignment fails with a null
            ' reference.
            l_lbl_correo = l_itm.FindControl("lbl_correo")
            l_lbl_correo.Attributes("style") = "display:none"
            l_lbl_tipodestinatario = l_itm.FindControl("lbl_tipodestinatario")
            l_lbl_tipodestinatario.Attributes("style") = "display:none"
        Next
    End Sub

    ''' <summary>
    ''' Only items present at call time get the handler, so the method must run again after any
    ''' rebinding of dtl_correos.
    ''' </summary>
    Public Sub s_agregarCorreoaLista()
        For Each l_itm As DataListItem In dtl_correos.Items
            Dim l_lbl_correo As Label
            Dim l_table As HtmlControls.HtmlTable
            l_lbl_correo = l_itm.FindControl("lbl_correo")
            l_table = l_itm.FindControl("tbl_correos")
            ' Clicking a recipient's table passes the alternate-address textbox and that label's
            ' address to cambiarTexto. The address, decoded from the label's markup, is escaped as a
            ' script string.
            l_table.Attributes("onclick") = "javascript:cambiarTexto(document.getElementById('" & txt_correosAlternativos.ClientID & "'), '" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.HtmlDecode(l_lbl_correo.Text)) & "');"
        Next
    End Sub

    ''' <summary>
    ''' Metodo genérico que verifica si la tabla recibida contiene la columna correoAdicional, y si tiene un filtro correoAdicional, para obtener correos de notificación alternos
    ''' </summary>
    ''' <param name="p_dtr_envio">Contiene una fila que esta siendo utilizada para enviar un correo, dentro de esta tabla se encuentra la columna correoAdicional</param>
    ''' <param name="p_int_id">Parametro que se utiliza para filtrar en la tabla consultada a partir del nombre de la tabla contenida en la fila p_dtr_envio</param>
    ''' <returns>Retorna un string con la lista de correos obtenidos filtrando en la tabla obtenida de la fila contenida en p_dtr_envio</returns>
    ''' <remarks>Se encuentra diseñado para utilizarse en reglas de notificación</remarks>
    Public Function f_str_retornarCorreodeRegla(ByVal p_dtr_envio As DataRow, ByVal p_int_id As Integer) As String
        Dim p_str_email As String = ""
        Dim l_str_valorCol, l_str_filtrocol As String
        Dim l_dtt_prtGuias As DataTable
        ' correoAdicional holds entries separated by "-", each written as table name, "|", filter.
        ' It is cast to String directly, so a null value in that column fails here.
        Dim l_str_tabla As String = p_dtr_envio("correoAdicional")
        ' Table names starting with "v_" are read through tablas.f_dtt_tablasIDAE, and all other
        ' names through Aplicacion.f_dtt_datosXtabla. Both filter on id equal to p_int_id.
        If Not p_dtr_envio("tabla").ToString.StartsWith("v_") Then
            l_dtt_prtGuias = Aplicacion.f_dtt_datosXtabla(CStr(p_dtr_envio("tabla")), "id=" & p_int_id, "*", web.f_str_empresaActual())
        Else
            l_dtt_prtGuias = tablas.f_dtt_tablasIDAE(CStr(p_dtr_envio("tabla")), "*", "id=" & p_int_id)
        End If

        If l_str_tabla <> "" Then
            'Verificar si la tabla a evaluar contiene la columna email e imprimir el valor en la notificación
            For Each tbl As String In l_str_tabla.Split("-"c)
                ' Every entry must contain a "|". Otherwise the index 1 read below throws.
                l_str_valorCol = tbl.ToString.Split("|"c)(0)
                l_str_filtrocol = tbl.ToString.Split("|"c)(1)
                Dim l_str_filtroOrig As String = l_str_filtrocol
                ' Bracketed placeholders in the filter are resolved against the source row just
                ' loaded.
                l_str_filtrocol = Correo.f_str_reemplazarTextoXDatos(l_str_filtrocol, l_dtt_prtGuias, "*")
                ' The filter is accepted if the replacement changed it, or if it never contained
                ' "[". For example, "activo=1" is used as it is. A bracketed filter that comes
                ' back unchanged means a placeholder column was not found, and the method throws.
                If l_str_filtrocol <> l_str_filtroOrig Or l_str_filtroOrig.Contains("[") = False Then
                    Dim l_dtt_email As DataTable = Aplicacion.f_dtt_datosXtabla(l_str_valorCol, l_str_filtrocol, "email", web.f_str_empresaActual())
                    ' Tables without an email column contribute nothing, and null addresses are
                    ' skipped.
                    If l_dtt_email.Columns.Contains("email") Then
                        For Each l_emaill As DataRow In l_dtt_email.Rows
                            If Not IsDBNull(l_emaill("email")) Then
                                ' Each address is followed by a comma, and the trailing comma is
                                ' trimmed after the loop. For example, addresses a and b give
                                ' "a,b," and then "a,b". Duplicates across entries are kept.
                                p_str_email &= l_emaill("email") & ","
                            End If
                        Next
                    End If
                Else
                    Throw New Exception(l_str_filtrocol & ": verifique que la columna exista en la vista")
                End If
            Next
        End If

        If p_str_email <> "" Then
            p_str_email = Left(p_str_email, p_str_email.Length - 1)
        End If
        Return p_str_email
    End Function

    ''' <summary>
    ''' Pasar los id y codigo de datatable a los ids de codigos estado en javascript
    ''' </summary>
    Private Sub s_cargarCodigosEstadosJavaScript(ByVal p_dtt As DataTable)
        ' Builds a script array of "id-codigo" strings. For example, rows (3, APR) and (5, CER)
        ' produce cargarcodigoestados(["3-APR","5-CER"]).
        Dim l_str_script As String = ""
        For Each l_drwCodigo As DataRow In p_dtt.Rows()
            l_str_script &= ",""" & l_drwCodigo("id") & "-" & l_drwCodigo("codigo") & """"
        Next
        ' An empty table registers no script. Otherwise the leading comma is removed.
        If Not l_str_script = "" Then
            l_str_script = l_str_script.Remove(0, 1)
            l_str_script = "javascript:cargarcodigoestados([" & l_str_script & "]);"
            ' The key "agregarscript" is fixed, so a second call in the same request with the same
            ' page type and key is not registered again.
            ScriptManager.RegisterStartupScript(Me.Page, Me.Page.GetType(), "agregarscript", l_str_script, True)
        End If
    End Sub


    ''' <summary>
    ''' Obtiene los Id de los estados que necesitan que se  diligencie un motivo u observación
    ''' </summary>
    ''' <param name="p_dtt_Estados">Datatable con los Id de todos los estados</param>
    ''' <param name="p_int_tipoControl">1 = Observacionees , 2 = Motivo</param>
    ''' <returns>string concatenado con separador "," de los Id de estados que necesitan motivo u observación </returns>
    Private Function f_str_ObtenerEstadoObligatorio(ByVal p_dtt_Estados As DataTable, p_int_tipoControl As Integer) As String
        ' RowFilter is set on the caller's DefaultView and stays in place after return. Any
        ' tipoControl other than 1 or 2 leaves the existing filter unchanged.
        Dim l_str_Estados As String = ""
        Select Case p_int_tipoControl
            Case 1 'Observaciones
                p_dtt_Estados.DefaultView.RowFilter = "observacionesObligatorio=1"
            Case 2 'Motivo
                p_dtt_Estados.DefaultView.RowFilter = "motivoObligatorio=1"
        End Select

        ' ToTable copies the filtered rows, and their ids are joined with commas. For example,
        ' states 2 and 7 give "2,7". No match returns an empty string.
        For Each l_fila As DataRow In p_dtt_Estados.DefaultView.ToTable.Rows
            l_str_Estados = l_str_Estados & "," & l_fila("Id").ToString
        Next
        If l_str_Estados <> String.Empty Then
            l_str_Estados = l_str_Estados.Remove(0, 1)
        End If

        Return l_str_Estados
    End Function

End Class
