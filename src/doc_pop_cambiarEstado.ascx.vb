' Builds the state-change popup for one document, whose id is read from a_int_idRegistro, and
' offers email and attachment options only for states that have a mailing rule. s_cargar takes the
' candidate states and matches them against the mailing rules for the document's subtype. It
' stores the default recipients and the reports for each state in hidden fields, and it attaches
' client script to drp_estados. s_esconderMostrarCampos calls s_estaContenido to decide from the
' same rules whether div_envios starts shown. The other methods fill the reason list, focus the
' notes box, run a cancellation through Documento and check a file name for duplicates.
Imports samm_logica
Imports capadatos.samm_datos
Imports samm_web.web
Partial Class controles_doc_pop_cambiarEstado
    Inherits Componente

    ''' <summary>
    ''' p_dtt must hold an "id" column of state ids. Nothing is bound or wired unless at least one
    ''' of those states has a mailing rule for this document's subtype.
    ''' </summary>
    Public Sub s_cargar(ByRef p_dtt As DataTable)
        Dim dba_log As New Seguridad
        dba_log.s_setPermisos(f_str_rolActual)
        ' The permission key is the page name taken from the raw URL. For
        ' "/app/doc_editar.aspx?id=5", the part before "?" is split on "/", its last segment is
        ' split on ".aspx", and the result is "doc_editar".
        Dim bln_mostrar As Boolean = dba_log.f_bol_tienePermisoArchivosDeBarraHerramientas(f_str_rolActual, Split(Request.RawUrl.Split("?")(0).Split("/")(Request.RawUrl.Split("?")(0).Split("/").Length - 1), ".aspx")(0), "adjuntarArchivo")
        Dim a_rec_doc As New doc_documento(a_int_idRegistro, f_int_usuarioActual)
        ' The same rule filter appears in s_esconderMostrarCampos and s_estaContenido. If it
        ' changes here, it must change in all three places, or the fields shown would disagree
        ' with the defaults loaded.
        Dim dtt_envios As DataTable = gen_envioCorreo.f_dttgen_envioCorreos(" envioCorreo_codigo like  '4_%'   and estrategia > 0 and id_subTipoDocumento=" & a_rec_doc.a_int_id_subtipoDocumento, "", "", f_str_empresaActual("gen_envioCorreo"))
        ' If p_dtt has no rows, this is empty, and the method ends without touching any control.
        Dim a_str_estados As String = Miscelanea.f_str_campoToComas(p_dtt, "id", ",")
        If a_str_estados <> "" Then
            ' The ids are placed unquoted in the Select expression. For example, "3,7" becomes
            ' "id_estadoTipoDocumento in (3,7)", so they must be numeric.
            Dim dtr_filtrados As DataRow() = dtt_envios.Select("id_estadoTipoDocumento in (" & a_str_estados & ")")
            ' This list holds the state of every mailing rule, not only the states passed in. The
            ' client scripts below use it to decide whether the selected state has email options.
            Dim str_estados As String = Miscelanea.f_str_campoToComas(dtt_envios, "id_estadoTipoDocumento", ",")
            If dtr_filtrados.Length > 0 Then
                Dim dtt As DataTable = f_dtt_tablaEmails(a_rec_doc.a_int_id)
                With dtl_correos
                    .DataSource = dtt
                    .DataBind()
                End With

                ' Each rule is paired with each passed state, and only equal pairs produce output.
                ' A rule whose state is not in p_dtt is skipped.
                For Each dtr_row As DataRow In dtt_envios.Rows
                    For Each str_estado As String In a_str_estados.Split(",")
                        If str_estado = dtr_row("id_estadoTipoDocumento") Then
                            ' Entries take the form "estrategia,state,recipients" and are joined
                            ' with ";". For example, two matching rules give "2,7,a;1,9,b". The
                            ' field is only appended to, so a value already present is kept.
                            If hdd_correosDefecto.Value = "" Then
                                hdd_correosDefecto.Value = dtr_row("estrategia") & "," & str_estado & "," & f_str_retornarCorreodeRegla(dtr_row, a_rec_doc.a_int_id)
                            Else
                                hdd_correosDefecto.Value = hdd_correosDefecto.Value & ";" & dtr_row("estrategia") & "," & str_estado & "," & f_str_retornarCorreodeRegla(dtr_row, a_rec_doc.a_int_id)
                            End If
                            ' A rule whose id_reporte is "0" adds nothing to hdd_reportes. Other
                            ' rules add an entry "id_reporte,state" in the same ";"-separated
                            ' format.
                            If dtr_row("id_reporte") <> "0" Then
                                If hdd_reportes.Value = "" Then
                                    hdd_reportes.Value = dtr_row("id_reporte") & "," & str_estado
                                Else
                                    hdd_reportes.Value = hdd_reportes.Value & ";" & dtr_row("id_reporte") & "," & str_estado
                                End If
                            End If
                        End If
                    Next
                Next
                s_mostrarNombre()
                s_agregarCorreoaLista()
                ' Assigning with "=" replaces any earlier onclick. A RadioButtonList renders its
                ' inputs as ClientID_0, ClientID_1 and so on, so each of the three items toggles
                ' its own block.
                rbl_tipoTabla.Attributes("onclick") = "javascript:mostrarEsconderItem('" & rbl_tipoTabla.ClientID & "_0','dest');mostrarEsconderItem('" & rbl_tipoTabla.ClientID & "_1','corr');mostrarEsconderItem('" & rbl_tipoTabla.ClientID & "_2','tipodest');"

                ' The "&=" operator appends to any script already on the attribute. The
                ' hidden-field text is passed through JavaScriptStringEncode because it sits
                ' inside a single-quoted JavaScript literal and can contain any recipient text.
                drp_estados.Attributes("onclick") &= "javascript:ValidatorEnable(document.getElementById('" & rev_correosAlternativos.ClientID & "')," & "correoContenido(document.getElementById('" & drp_estados.ClientID & "'),'" & str_estados & "'));agregarCorreo('" & lbl_correos.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');agregarCorreo('" & txt_correosAlternativos.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');agregarCorreo('" & vlsFormulario.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');agregarCorreo('" & rbl_tipoTabla.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');agregarCorreo('" & span_adjuntar.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');correosPrecargados('" & System.Web.HttpUtility.JavaScriptStringEncode(Me.hdd_correosDefecto.Value) & "', document.getElementById('" & Me.txt_correosAlternativos.ClientID & "'), document.getElementById('" & Me.drp_estados.ClientID & "'));agregarCorreo('" & Me.div_envios.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"

                ' This is the same script as onclick, except it has no agregarCorreo call for
                ' span_adjuntar. Both handlers must be edited together.
                drp_estados.Attributes("onchange") &= "javascript:ValidatorEnable(document.getElementById('" & rev_correosAlternativos.ClientID & "')," & "correoContenido(document.getElementById('" & drp_estados.ClientID & "'),'" & str_estados & "'));agregarCorreo('" & lbl_correos.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');agregarCorreo('" & txt_correosAlternativos.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');agregarCorreo('" & vlsFormulario.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');agregarCorreo('" & rbl_tipoTabla.ClientID & "','" & drp_estados.ClientID & "','" & str_estados & "');correosPrecargados('" & System.Web.HttpUtility.JavaScriptStringEncode(Me.hdd_correosDefecto.Value) & "', document.getElementById('" & Me.txt_correosAlternativos.ClientID & "'), document.getElementById('" & Me.drp_estados.ClientID & "'));agregarCorreo('" & Me.div_envios.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"

                'mostrar archivos adjuntos 
                If bln_mostrar Then
                    ' This runs before the checks below, which read each list's DataSource. List
                    ' controls do not keep DataSource across postbacks, so the checks only see
                    ' tables assigned during this request.
                    s_cargarArchivosAdjuntos(a_rec_doc.a_int_id_subtipoDocumento)
                    chb_impresion.Attributes("onclick") = "javascript:s_checkTodopersonalizado('" & chb_impresion.ClientID & "','" & cbl_impresion.ClientID & "');"
                    chb_adjuntos.Attributes("onclick") = "javascript:s_checkTodopersonalizado( '" & chb_adjuntos.ClientID & "', '" & cbl_adjuntos.ClientID & "');"
                    chb_adjuntosEquipo.Attributes("onclick") = "javascript:s_checkTodopersonalizado( '" & chb_adjuntosEquipo.ClientID & "', '" & cbl_adjuntosEquipo.ClientID & "');"
                    chb_adjuntosModelo.Attributes("onclick") = "javascript:s_checkTodopersonalizado( '" & chb_adjuntosModelo.ClientID & "', '" & cbl_adjuntosModelo.ClientID & "');"
                    chb_adjuntosFamilia.Attributes("onclick") = "javascript:s_checkTodopersonalizado( '" & chb_adjuntosFamilia.ClientID & "', '" & cbl_adjuntosFamilia.ClientID & "');"
                    chb_ItemsCotizacion.Attributes("onclick") = "javascript:s_checkTodopersonalizado( '" & chb_ItemsCotizacion.ClientID & "', '" & cbl_ItemsCotizacion.ClientID & "');"
                    'Mostrar adjuntos segun los seleccionados
                    If cbl_impresion.DataSource IsNot Nothing AndAlso CType(cbl_impresion.DataSource, DataTable).Rows.Count > 0 And bln_mostrar Then
                        Dim oitem As Web.UI.WebControls.ListItem
                        For Each oitem In cbl_impresion.Items
                            ' Each item's value is copied into an "idreporte" attribute, which
                            ' client script can read from the rendered item.
                            oitem.Attributes.Add("idreporte", oitem.Value)
                        Next
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & chb_impresion.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & img_impresion.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & chb_impresion.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & img_impresion.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"

                    End If

                    If cbl_adjuntos.DataSource IsNot Nothing AndAlso CType(cbl_adjuntos.DataSource, DataTable).Rows.Count > 0 And bln_mostrar Then
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & chb_adjuntos.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & img_adjuntos.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & chb_adjuntos.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & img_adjuntos.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"

                    End If

                    If cbl_adjuntosEquipo.DataSource IsNot Nothing AndAlso CType(cbl_adjuntosEquipo.DataSource, DataTable).Rows.Count > 0 And bln_mostrar Then
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & chb_adjuntosEquipo.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & img_adjuntosEquipo.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & chb_adjuntosEquipo.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & img_adjuntosEquipo.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"

                    End If

                    If cbl_adjuntosModelo.DataSource IsNot Nothing AndAlso CType(cbl_adjuntosModelo.DataSource, DataTable).Rows.Count > 0 And bln_mostrar Then
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & chb_adjuntosModelo.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & img_adjuntosModelo.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & chb_adjuntosModelo.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & img_adjuntosModelo.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"

                    End If

                    If cbl_adjuntosFamilia.DataSource IsNot Nothing AndAlso CType(cbl_adjuntosFamilia.DataSource, DataTable).Rows.Count > 0 And bln_mostrar Then
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & chb_adjuntosFamilia.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & img_adjuntosFamilia.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & chb_adjuntosFamilia.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & img_adjuntosFamilia.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                    End If

                    If cbl_ItemsCotizacion.DataSource IsNot Nothing AndAlso CType(cbl_ItemsCotizacion.DataSource, DataTable).Rows.Count > 0 And bln_mostrar Then
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & chb_ItemsCotizacion.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onclick") &= "agregarCorreo('" & img_ItemsCotizacion.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & chb_ItemsCotizacion.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                        drp_estados.Attributes("onchange") &= "agregarCorreo('" & img_ItemsCotizacion.ClientID & "','" & Me.drp_estados.ClientID & "','" & str_estados & "');"
                    End If
                End If
                'asignar visibilidad 
                cbl_impresion.Visible = bln_mostrar
                ' Setting Visible to False means the lists and checkboxes are not rendered at all.
                ' This only happens when a rule matched; otherwise they keep their markup
                ' defaults.
                cbl_adjuntos.Visible = bln_mostrar
                cbl_adjuntosFamilia.Visible = bln_mostrar
                cbl_adjuntosEquipo.Visible = bln_mostrar
                cbl_adjuntosModelo.Visible = bln_mostrar
                cbl_ItemsCotizacion.Visible = bln_mostrar
                chb_adjuntos.Visible = bln_mostrar
                chb_impresion.Visible = bln_mostrar
                chb_adjuntosEquipo.Visible = bln_mostrar
                chb_adjuntosModelo.Visible = bln_mostrar
                chb_adjuntosFamilia.Visible = bln_mostrar
                chb_ItemsCotizacion.Visible = bln_mostrar

            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike s_cargar, this hides fields with inline styles instead of Visible. The controls are
    ''' still rendered, so the ClientIDs used by the scripts wired in s_cargar exist on the page.
    ''' </summary>
    Private Sub s_esconderMostrarCampos()
        Dim a_rec_doc As New doc_documento(a_int_idRegistro, f_int_usuarioActual)
        Dim dtt_envios As DataTable = gen_envioCorreo.f_dttgen_envioCorreos(" envioCorreo_codigo like  '4_%'   and estrategia > 0 and id_subTipoDocumento=" & a_rec_doc.a_int_id_subtipoDocumento, "", "id_estadoTipoDocumento", f_str_empresaActual("gen_envioCorreo"))
        Dim bln_contenido As Boolean = s_estaContenido()
        If bln_contenido Then
            ' An empty display value removes the inline hiding and falls back to the element's
            ' normal display.
            div_envios.Attributes("style") = "display:"
        Else
            div_envios.Attributes("style") = "display:none"
        End If
        ' These start hidden whatever state is selected. Only div_envios depends on
        ' s_estaContenido.
        rbl_tipoTabla.Attributes("style") = "display:none"
        lbl_correos.Attributes("style") = "display:none"
        txt_correosAlternativos.Attributes("style") = "display:none"
        cbl_impresion.Attributes("style") = "display:none"
        cbl_adjuntos.Attributes("style") = "display:none"
        cbl_adjuntosEquipo.Attributes("style") = "display:none"
        cbl_adjuntosModelo.Attributes("style") = "display:none"
        cbl_adjuntosFamilia.Attributes("style") = "display:none"
        cbl_ItemsCotizacion.Attributes("style") = "display:none"
        chb_ItemsCotizacion.Attributes("style") = "display:none"
        chb_adjuntos.Attributes("style") = "display:none"
        chb_adjuntosEquipo.Attributes("style") = "display:none"
        chb_adjuntosModelo.Attributes("style") = "display:none"
        chb_adjuntosFamilia.Attributes("style") = "display:none"
        chb_impresion.Attributes("style") = "display:none"
        img_adjuntos.Attributes("style") = "display:none"
        img_adjuntosEquipo.Attributes("style") = "display:none"
        img_adjuntosFamilia.Attributes("style") = "display:none"
        img_adjuntosModelo.Attributes("style") = "display:none"
        img_impresion.Attributes("style") = "display:none"
    End Sub

    ''' <summary>
    ''' Returns True only when drp_estados has a non-empty selection that equals the state of some
    ''' rule. With no rules, or no selection, it returns False.
    ''' </summary>
    Private Function s_estaContenido() As Boolean
        Dim a_rec_doc As New doc_documento(a_int_idRegistro, f_int_usuarioActual)
        Dim dtt_envios As DataTable = gen_envioCorreo.f_dttgen_envioCorreos("envioCorreo_codigo like  '4_%'   and estrategia > 0 and id_subTipoDocumento=" & a_rec_doc.a_int_id_subtipoDocumento, "", "id_estadoTipoDocumento", f_str_empresaActual("gen_envioCorreo"))
        If dtt_envios.Rows.Count > 0 Then
            Dim strArrayStrings As String = Miscelanea.f_str_campoToComas(dtt_envios, "id_estadoTipoDocumento", ",")
            For Each str_estados As String In strArrayStrings.Split(",")
                ' For example, if the rules cover states "3,7", a selected value of "7" returns
                ' True, while "" or "5" falls through to False.
                If str_estados = drp_estados.SelectedValue And drp_estados.SelectedValue <> "" Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills drp_total with the reasons of every state in the comma list. Each state also gets a
    ''' placeholder item.
    ''' </summary>
    Private Sub s_cargarMotivos(ByVal p_str_idEstados As String)
        ' An empty list becomes "in (0)" so that the filter stays valid.
        Dim dtt_motivos As DataTable = doc_motivoestado.f_dttdoc_motivoestados("id_estadoTipoDocumento in (" & IIf(p_str_idEstados = "", 0, p_str_idEstados) & ")", "", "id,id_estadoTipoDocumento,motivoEstado", f_str_empresaActual("doc_motivoEstado"))
        dtt_motivos.Columns.Add("ids", GetType(String))
        For Each dtr_motivo As DataRow In dtt_motivos.Rows
            ' The value joins the reason id and its state. For example, reason 12 of state 7 gives
            ' "12_7", so reasons from different states stay distinct in one list.
            dtr_motivo("ids") = dtr_motivo("id") & "_" & dtr_motivo("id_estadoTipoDocumento")
        Next

        ' Each state gets a row with id 0, the resource text as its label and a value such as
        ' "0_7". An empty input still splits into one element, which gives the value "0_".
        For Each str_estado As String In p_str_idEstados.Split(",")
            Dim dtr_row As DataRow = dtt_motivos.NewRow()
            dtr_row("id") = 0
            dtr_row("ids") = "0_" & str_estado
            dtr_row("motivoEstado") = Resources.res_controles.seleccione
            dtt_motivos.Rows.Add(dtr_row)
        Next
        With drp_total
            ' Rows are sorted as strings on "ids". The "0_" placeholders therefore come before any
            ' reason whose id starts with 1 to 9, and "10_3" sorts before "9_3".
            .DataSource = New DataView(dtt_motivos, "", "ids", DataViewRowState.CurrentRows).ToTable
            .DataTextField = "motivoEstado"
            .DataValueField = "ids"
            .DataBind()
        End With
    End Sub
    ''' <summary>
    ''' After 500 ms, the script moves focus to txt_notas. A missing element is caught and ignored.
    ''' The overload that takes a control also sends the block on a partial postback when this
    ''' control sits in an UpdatePanel that is being updated.
    ''' </summary>
    Private Sub Establecerfoco()
        System.Web.UI.ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "FocusScript", "window.setTimeout('DoFocusCamEst()', 500);" & "function DoFocusCamEst(){" & "try {document.getElementById('" & txt_notas.ClientID & "').focus();} catch (ex) {}" & "}", True)
    End Sub

    ''' <summary>
    ''' Acts only when the selected state's code is "CAN". Any other state leaves the document
    ''' unchanged.
    ''' </summary>
    Private Sub s_cancelarPadre(ByVal p_int_doc As Integer)
        Dim a_str_msjInfo As String = ""
        Dim a_rec_doc As doc_documento
        ' The shared field is set from the selection before the code check, so it keeps the
        ' selected id even when no change is made.
        a_int_idEstado = drp_estados.SelectedValue
        a_rec_doc = New doc_documento(p_int_doc, f_int_usuarioActual)
        Dim l_rec_estado As doc_estadoTipoDocumento = New doc_estadoTipoDocumento(a_int_idEstado, -1)
        If l_rec_estado.a_str_estadoTipoDocumento_codigo = "CAN" Then
            If Not Documento.f_bln_puedeCancelar(a_rec_doc) Then
                lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "cancelarDocumentoHijos")
            Else
                ' The selected id is replaced by the "CAN" state that Documento resolves for this
                ' document's type and company. The change then uses that id.
                a_int_idEstado = Documento.f_int_estadoDocumento("CAN", a_rec_doc.a_int_id_tipodocumento, f_str_empresaActual)
                Dim l_smm_doc As New Documento()
                a_str_msjInfo = l_smm_doc.f_str_cambiarEstadoDocumento( _
                                            a_rec_doc, _
                                            a_int_idEstado, _
                                            f_str_empresaActual("doc_documento"), _
                                            f_str_licencia, _
                                            f_int_usuarioActual, _
                                            f_str_empresaActual("gen_config"), _
                                            f_str_empresaActual("doc_estadoTipoDocumento"), _
                                            txt_notas.Text)
                ' The text returned by f_str_cambiarEstadoDocumento is passed on with the document
                ' for display.
                s_manejoDeMensajes(a_str_msjInfo, a_rec_doc)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a resource message followed by p_str_nombre when an active file row for the object
    ''' and table has exactly that name. Otherwise it returns an empty string.
    ''' </summary>
    Public Function s_validarDuplicados(ByVal p_str_nombre As String, ByVal a_int_id As Integer, ByVal a_str_tabla As String) As String
        ' Single quotes in the table name are doubled so the name stays one quoted literal in the
        ' filter.
        Dim dtt_reportes As DataTable = gen_archivo.f_dttgen_archivos("idObjeto=" & a_int_id & " and tabla='" & Replace(a_str_tabla, "'", "''") & "' and active=1", "", "", "")
        Dim str_nombreArchivo As String = ""
        Dim mensaje As String = ""
        If dtt_reportes IsNot Nothing Then
            For Each dtr_row As DataRow In dtt_reportes.Rows
                str_nombreArchivo = dtr_row("archivo")
                ' This uses the VB "=" operator. The first match returns at once, so later
                ' duplicates are not looked at.
                If str_nombreArchivo = p_str_nombre Then
                    mensaje = f_str_textoDesdeArchivoRecurso("res_mensajes", "existeArchivo") & p_str_nombre
                    Return mensaje
                End If
            Next
        End If
        ' The result is also empty when the query returns Nothing or no rows.
        Return mensaje
    End Function

End Class
