' Builds the state-change popup for the document in a_int_idRegistro. It fills a state dropdown
' and hidden lists keyed by state id. It also works out whether the document has a visit or
' belongs to a rental, and wires one client-side onchange chain to those controls. The chain
' changes the color, the description, the order warning, the motive list, the report choice and
' the shown table rows. The fields a_int_alquiler and a_bol_editaMoneda are shared with the base
' control and set here. The onchange script must be assembled after all lists are bound, because
' it embeds values read from the bound table.
Imports System.Data
Imports samm_web
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports samm_logica
Imports capadatos

Partial Class controles_doc_pop_cambiarEstado
    Inherits Componente
    ''' <summary>
    ''' These four lists are bound to the same states table with the state id as value, each
    ''' carrying one column as text, so client script can look up a state's total, color, order,
    ''' description or inventory flag by the selected id.
    ''' </summary>
    Protected WithEvents drp_total As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_colores As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_orden As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_descripcion As System.Web.UI.WebControls.DropDownList
    Protected WithEvents drp_inventario As System.Web.UI.WebControls.DropDownList
    Protected WithEvents pnl_color As System.Web.UI.WebControls.Panel
    Protected WithEvents lbl_descripcion As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_avisoOrden As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Filled by s_cargarMotivos for every listed state; its onchange mirrors the chosen value into
    ''' hdd_motivoSeleccionado.
    ''' </summary>
    Protected WithEvents drp_motivos As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents rfv_motivoObligatorio As System.Web.UI.WebControls.RequiredFieldValidator
    ''' <summary>
    ''' These table rows are shown or hidden on the client by mostrarSeccion and
    ''' validarNumeroDeMotivos, keyed on the selected state's code.
    ''' </summary>
    Protected WithEvents tr_motivo As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rfv_notas As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents tr_cancelaPadre As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr_visita As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr_alquiler As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents tr_remisionALQ As System.Web.UI.HtmlControls.HtmlTableRow

    ''' <summary>
    ''' With p_int_estado &gt; 0 only that one state is offered; otherwise the states allowed for
    ''' the current document, user and role are loaded, then filtered by the document's type.
    ''' </summary>
    Private Sub s_cargarEstados(ByVal p_int_estado As Integer)
        Dim l_doc_documento As New samm_datos.doc_documento(a_int_idRegistro, f_int_usuarioActual)
        Dim l_dtt_estados As DataTable

        ' The current state's orden is later handed to validarOrdenEstado, and the subtype's
        ' id_tipoDocumento decides which extra sections the script may toggle.
        Dim l_doc_estadoTipoDocumento As New samm_datos.doc_estadoTipoDocumento(l_doc_documento.a_int_id_estadoTipoDocumento, -1)
        Dim l_doc_subtipoDocumento As New samm_datos.doc_subtipoDocumento(l_doc_documento.a_int_id_subtipoDocumento, -1)

        ' Picks mail reports whose code starts with '4' plus at least one more character, whose
        ' target state is reachable from the current state through an active transition, and that
        ' belong to the document's subtype.
        Dim l_dtt_ReportesPertenecientes As Data.DataTable = samm_datos.gen_envioCorreo.f_dttgen_envioCorreos(" envioCorreo_codigo like  '4_%' " & _
                                    " and estrategia > 0 " & _
                                    " and id_estadotipodocumento>0" & _
                                    " and id_estadotipodocumento in (select id_estadotipodocumento_destino from doc_estadotipodocumento_subtipodocumento where active=1" & _
                                    " and id_estadotipodocumento in (" & l_doc_documento.a_int_id_estadoTipoDocumento & "))" & _
                                    " and id_subTipoDocumento=" & l_doc_documento.a_int_id_subtipoDocumento, , , f_str_empresaActual("gen_envioCorreo"))

        Dim bol_documentoAsociado As Boolean = False

        Dim bol_esAlquiler As Boolean = False

        Dim str_reportesConEmail As String = ""
        For Each l_dtr_reporte As DataRow In l_dtt_ReportesPertenecientes.Rows
            ' Builds "|state=report" pairs; for rows (7,31) and (9,40) the string is "|7=31|9=40",
            ' and the leading pipe is dropped below to give "7=31|9=40" for s_seleccionarReporte.
            str_reportesConEmail = str_reportesConEmail & "|" & l_dtr_reporte("id_estadotipodocumento") & "=" & l_dtr_reporte("id_reporte")
        Next
        If Not str_reportesConEmail = "" Then str_reportesConEmail = str_reportesConEmail.Remove(0, 1)

        'Verificar si la OT tiene asociada una visita
        Dim dtt_visitas As DataTable
        ' Any active fixed visit pointing at this document as its OT sets bol_documentoAsociado,
        ' which only matters later when the subtype's type is 2.
        dtt_visitas = samm_datos.cnt_visitaFija.f_dttcnt_visitaFijas(" active =1 and [id_documento.ot]=" & l_doc_documento.a_int_id, , , f_str_empresaActual)
        bol_documentoAsociado = dtt_visitas.Rows.Count > 0
        dtt_visitas = Nothing
        ' The first traceability row with a rental document supplies a_int_alquiler; with no rows
        ' the field keeps its prior value.
        Dim dtt_documentoAlquiler As DataTable = samm_datos.equ_trazabilidad.f_dttequ_trazabilidades("[id_documento.alquiler]>0 and id_documento=" & a_int_idRegistro, , , f_str_empresaActual)
        bol_esAlquiler = dtt_documentoAlquiler.Rows.Count > 0
        If dtt_documentoAlquiler.Rows.Count > 0 Then
            a_int_alquiler = dtt_documentoAlquiler.Rows(0)("id_documento.alquiler")
        End If
        dtt_documentoAlquiler = Nothing

        ' The final rental flag comes from this call, which is given the a_int_alquiler found
        ' above.
        bol_esAlquiler = samm_logica.doc_Alquiler.f_bol_perteneceAUnAlquiler(l_doc_documento.a_int_id, a_int_alquiler)
        Dim str_web_valor As String = samm_datos.gen_config.f_dttgen_configes("modulo = 'documentos' and config='devolverElementosOT'", "eid", "id, config, valor", f_str_empresaActual).Rows(0)("valor").ToString
        Dim str_itemsNoFueronAdicionados As String = ""

        ' Both branches must return the columns the bindings below use: id, estado, color, orden,
        ' descripcion, afectaInventario.
        If p_int_estado > 0 Then
            l_dtt_estados = samm_datos.doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id=" & p_int_estado, _
            , "id,estadoTipoDocumento as estado,estadoTipoDocumento_codigo as codigo,color,orden,descripcion,afectaInventario,observacionesObligatorio,motivoObligatorio", f_str_empresaActual("doc_estadoTipoDocumento"))
        Else
            l_dtt_estados = f_dtt_estadosDocumentoActual(a_int_idRegistro, f_int_usuarioActual, f_str_empresaActual("doc_estadoTipoDocumento_subtipodocumento"), CInt(f_str_rolActual))
            l_dtt_estados = f_dtt_filtrarXTipoDocumento(l_dtt_estados, l_doc_documento.a_int_id_tipodocumento)
        End If

        s_cargar(l_dtt_estados)

        s_cargarCodigosEstadosJavaScript(l_dtt_estados)

        drp_estados.DataSource = l_dtt_estados
        drp_estados.DataTextField = "estado"
        drp_estados.DataValueField = "id"
        drp_estados.DataBind()
        ' An empty-valued placeholder is put at index 0, and each hidden list gets one too, so
        ' indexes stay aligned across all five lists.
        drp_estados.Items.Insert(0, New System.Web.UI.WebControls.ListItem(Resources.res_controles.seleccione, ""))

        drp_estados.SelectedIndex = 0


        drp_colores.DataSource = l_dtt_estados
        drp_colores.DataTextField = "color"
        drp_colores.DataValueField = "id"
        drp_colores.DataBind()
        ' White, order 0, an empty description and inventory 0 are the values the client reads
        ' while the placeholder is selected.
        drp_colores.Items.Insert(0, New System.Web.UI.WebControls.ListItem("#FFFFFF", ""))

        drp_colores.SelectedIndex = 0


        drp_orden.DataSource = l_dtt_estados
        drp_orden.DataTextField = "orden"
        drp_orden.DataValueField = "id"
        drp_orden.DataBind()
        drp_orden.Items.Insert(0, New System.Web.UI.WebControls.ListItem("0", ""))

        drp_orden.SelectedIndex = 0


        drp_descripcion.DataSource = l_dtt_estados
        drp_descripcion.DataTextField = "descripcion"
        drp_descripcion.DataValueField = "id"
        drp_descripcion.DataBind()
        drp_descripcion.Items.Insert(0, New System.Web.UI.WebControls.ListItem("", ""))

        drp_descripcion.SelectedIndex = 0


        drp_inventario.DataSource = l_dtt_estados
        drp_inventario.DataTextField = "afectaInventario"
        drp_inventario.DataValueField = "id"
        drp_inventario.DataBind()
        drp_inventario.Items.Insert(0, New System.Web.UI.WebControls.ListItem("0", ""))

        drp_inventario.SelectedIndex = 0

        ' The ids come from the bound DataSource table, so the inserted placeholders are not part
        ' of the list.
        s_cargarMotivos(f_str_campoToComas(drp_estados.DataSource, "id", ","))

        ' Starts hidden; validarOrdenEstado shows it after comparing the chosen state's orden with
        ' the current state's orden.
        lbl_avisoOrden.Style("display") = "none"

        ' OJO ESTE CODIGO VA AL FINAL, POR QUE APARECE EN EL CONSTRUCTOR, LO CUAL IMPIDE QUE SE PUEDAN ADICIONAR EVENTOS ONCHANGE A DESARROLLO _
        ' CUSTOMIZADOS EN EL NEGOCIO
        drp_estados.Attributes("onchange") &= "javascript:HabilitarCamposObligatorios('" & drp_estados.ClientID & "','" & f_str_ObtenerEstadoObligatorio(drp_estados.DataSource, 2) & "','" & f_str_ObtenerEstadoObligatorio(drp_estados.DataSource, 1) & "','" & rfv_motivoObligatorio.ClientID & "','" & rfv_notas.ClientID & "');" & _
                                    "CargarHijo_v2('" & drp_estados.ClientID & "','" & drp_motivos.ClientID & "','" & drp_total.ClientID & "','" & hdd_motivoSeleccionado.ClientID & "');" & _
                                    "validarOrdenEstado('" & drp_estados.ClientID & "','" & drp_orden.ClientID & "','" & lbl_avisoOrden.ClientID & "'," & l_doc_estadoTipoDocumento.a_int_orden & ");" & _
                                    "establecerColorEstado('" & drp_estados.ClientID & "','" & drp_colores.ClientID & "','" & pnl_color.ClientID & "');" & _
                                    "estableceDescripcionEstado('" & drp_estados.ClientID & "','" & drp_descripcion.ClientID & "','" & lbl_descripcion.ClientID & "');" & _
                                    "mostrarSeccion('" & drp_estados.ClientID & "','" & tr_cancelaPadre.ClientID & "','CAN');" & _
                                    "mostrarTRM('" & drp_estados.ClientID & "','" & drp_inventario.ClientID & "','" & tr_trm.ClientID & "');" & _
                                    "validarNumeroDeMotivos('" & drp_motivos.ClientID & "','" & tr_motivo.ClientID & "');" & _
                                    "s_seleccionarReporte('" & drp_estados.ClientID & "','" & cbl_impresion.ClientID & "','" & str_reportesConEmail & "');" & _
            IIf(l_doc_subtipoDocumento.a_int_id_tipoDocumento = 2 And bol_documentoAsociado, "mostrarSeccion('" & drp_estados.ClientID & "','" & tr_visita.ClientID & "','CAN');", " ") & _
            IIf(l_doc_subtipoDocumento.a_int_id_tipoDocumento = 2 And bol_esAlquiler, "mostrarSeccion('" & drp_estados.ClientID & "','" & tr_alquiler.ClientID & "','CAN');", " ") & _
            IIf((l_doc_subtipoDocumento.a_int_id_tipoDocumento = 3 Or l_doc_subtipoDocumento.a_int_id_tipoDocumento = 6 Or l_doc_subtipoDocumento.a_int_id_tipoDocumento = 5 Or l_doc_subtipoDocumento.a_int_id_tipoDocumento = 7) And bol_esAlquiler, "mostrarSeccion('" & drp_estados.ClientID & "','" & tr_remisionALQ.ClientID & "','CER');", " ")

        ' Plain assignment replaces any earlier onchange on the motive list.
        drp_motivos.Attributes("onchange") = "javascript:MM_findObj('" & hdd_motivoSeleccionado.ClientID & "').value=this.value;"

        'Activa o desactiva el txt del TRM dependiendo de la moneda del documento.
        If l_doc_documento.a_int_id_moneda = 1 Then ' MONEDA NACIONAL
            tr_trm.Visible = False
        ElseIf Not New samm_datos.doc_tipoDocumento(l_doc_documento.a_int_id_tipodocumento, 1).a_bol_esSalida Then
            txt_trm.Text = CStr(New samm_datos.gen_moneda(l_doc_documento.a_int_id_moneda, 1).a_dbl_cambio)
            'verificar si se puede editar el cambio de la OT.
            Dim l_sam_seguridad As New samm_logica.Seguridad
            l_sam_seguridad.s_setPermisos(CInt(f_str_rolActual))
            a_bol_editaMoneda = l_sam_seguridad.f_bln_tienePermiso("gen_moneda", "editar")
            txt_trm.Enabled = a_bol_editaMoneda

        Else
            tr_trm.Visible = False
        End If

        ' COTIZACION de una ORDEN DE TRABAJO, siempre que la OT no tenga items que la cotizacion no tiene
        If l_doc_subtipoDocumento.a_int_id_tipoDocumento = 5 And l_doc_documento.a_int_id_subtipoDocumento = 12 And New samm_datos.doc_documento(l_doc_documento.a_int_id_documento, -1).a_int_id_tipodocumento = 2 AndAlso Not f_bol_itemsPadreEnDocActual(l_doc_documento, f_str_empresaActual) Then
            ' Runs for a type 5 subtype when the document is subtype 12, its parent is type 2 and
            ' f_bol_itemsPadreEnDocActual is false. Every offered state that affects inventory is
            ' gathered into a comma list, e.g. ids 14 and 15 give "14,15" once the trailing comma
            ' is removed.
            Dim dtw_documentoItemsAQCotizacion As New DataView(l_dtt_estados, " afectaInventario='True'", "", DataViewRowState.CurrentRows)
            For Each l_dtr_item As DataRow In dtw_documentoItemsAQCotizacion.ToTable.Rows
                str_itemsNoFueronAdicionados = str_itemsNoFueronAdicionados & l_dtr_item("id") & ","
            Next
            If Not str_itemsNoFueronAdicionados = "" Then str_itemsNoFueronAdicionados = str_itemsNoFueronAdicionados.Remove(str_itemsNoFueronAdicionados.LastIndexOf(","), 1)

            ' The label is made Visible so it renders, but hidden with display:none so
            ' s_estadoCerrada can reveal it on the client.
            lbl_error.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "elementosNoIncluidosOT")
            lbl_error.Visible = True
            lbl_error.Attributes("style") = "display:none"
            ' Appended after the whole chain, so the check runs last and the handler then returns
            ' false.
            drp_estados.Attributes("onchange") = drp_estados.Attributes("onchange") & "s_estadoCerrada('" + drp_estados.ClientID + "','" + str_itemsNoFueronAdicionados + "', '" + lbl_error.ClientID + "');return false;"
        End If
    End Sub

End Class
