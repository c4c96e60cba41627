' Turns the result string of a document status change into on-screen feedback. A single method,
' s_manejoDeMensajes, checks the string for marker characters in a fixed order, and the first
' match wins. Depending on the marker it opens a warehouse popup, lists the affected documents, or
' shows a resource or literal error. Any other non-empty text is thrown as an exception. Only an
' empty result clears the form and raises the base OnAceptar, and only when no message is pending.
Imports capadatos
Imports samm_web

Partial Class controles_doc_pop_cambiarEstado
    Inherits Componente

    '''<summary>
    '''Control lbl_error.
    '''</summary>
    Protected WithEvents lbl_error As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lbl_listadoDocumentos.
    '''</summary>
    Protected WithEvents lbl_listadoDocumentos As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lbl_docPrincipal.
    '''</summary>
    Protected WithEvents lbl_docPrincipal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control tbl_actualizarDocumentos.
    '''</summary>
    Protected WithEvents tbl_actualizarDocumentos As Global.System.Web.UI.HtmlControls.HtmlTable

    Private Sub s_manejoDeMensajes(p_str_error As String, Optional ByVal p_obj_doc As samm_datos.doc_documento = Nothing)

        Dim l_dtt_bodegas As DataTable
        ' Loads the current user's active warehouses for the current company, and the row count
        ' decides whether the warehouse popup can open.
        l_dtt_bodegas = samm_datos.gen_bodega_usuario.f_dttgen_bodega_usuarios("active=1 and id_usuario=" & web.f_int_usuarioActual, "", "id_bodega,sugerir", web.f_str_empresaActual)

        ' Branch order matters: a string holding several markers is handled only by the first one
        ' tested.
        If p_str_error.Contains("@") Then
            If l_dtt_bodegas.Rows.Count > 0 Then
                ' The popup is delayed 500 ms, and its query string carries the record id with
                ' sal=1, while the "#" branch sends sal=0.
                ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "openBodegas", "window.setTimeout('popup_1()', 500);function popup_1(){popup_ventanaNuevo('doc_bodegasItem','bod' ,'' ,'' ,'&idd=" & a_int_idRegistro & "&sal=1');}", True)
                lbl_mensaje.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", "actualizarBodegas")
            Else
                ' With no active warehouse rows, no popup is registered, so only the message is
                ' shown.
                lbl_mensaje.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", "noMoviBodega")
            End If
        ElseIf p_str_error.Contains("#") Then
            If l_dtt_bodegas.Rows.Count > 0 Then
                ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), "openBodegas", "window.setTimeout('popup_1()', 500);function popup_1(){popup_ventanaNuevo('doc_bodegasItem','bod' ,'' ,'' ,'&idd=" & a_int_idRegistro & "&sal=0');}", True)
                lbl_mensaje.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", "actualizarBodegas")
            Else
                lbl_mensaje.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", "noMoviBodega")
            End If
        ElseIf p_str_error.Contains("|") Then 'e.j 170421,88,1|18
            lbl_listadoDocumentos.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "documentosAfectados") & "<br/>" & f_str_documentosAfectados(p_str_error)
            ' For "170421,88,1|18", Split("|")(1) gives "18" and Split(",")(0) gives "18", so the
            ' main document shown is 18, and CInt fails if that part is not numeric.
            lbl_docPrincipal.Text = CInt(p_str_error.Split("|")(1).Split(",")(0))
            tbl_actualizarDocumentos.Visible = True
        ElseIf p_str_error.Contains("$") Then 'e.j 30735584825$30735584825
            lbl_docPrincipal.Text = p_str_error.Split("$")(0)
            ' For "A$B,C", A becomes the main document, and B and C are listed on separate lines.
            lbl_listadoDocumentos.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "documentosAfectados") & "<br/>" & p_str_error.Split("$")(1).Replace(",", "<br/>")
            tbl_actualizarDocumentos.Visible = True
        ElseIf p_str_error.Contains("/") Then
            ' The text before the first "/" is used as the resource key for the message.
            lbl_error.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", p_str_error.Split("/")(0))
            lbl_error.Visible = True
            lbl_error.Attributes("style") = "display:"
        ElseIf p_str_error = "noPermiteSalidasRojo" Then
            ' Needs p_obj_doc to be passed, because its id builds the link to the document page.
            lbl_error.Text = "<span ><a style=color:Red href='" & web.f_str_sitioWeb() & "/forms/doc/itemDocumento.aspx?d=" & p_obj_doc.a_int_id & "'>" & web.f_str_textoDesdeArchivoRecurso("res_mensajes", p_str_error) & " </a></span>"
            lbl_error.Visible = True
            lbl_error.Attributes("style") = "display:"
        ElseIf p_str_error.Contains("val_") Then
            ' Shows the rest of the text literally, not as a resource key.
            lbl_error.Text = p_str_error.Replace("val_", "")
            lbl_error.Visible = True
            lbl_error.Attributes("style") = "display:"
        ElseIf p_str_error.Contains("motivoObligatorio") Or p_str_error.Contains("observacionObligatorio") Then

            lbl_error.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", p_str_error)
            lbl_error.Visible = True
            lbl_error.Attributes("style") = "display:"

        ElseIf p_str_error <> "" Then
            ' Any other non-empty result is unexpected here and is passed up to the caller.
            Throw New Exception(p_str_error)
        Else
            tbl_actualizarDocumentos.Visible = False
            txt_notas.Text = ""
            ' When a document is supplied, earlier text in lbl_mensaje is kept, which then stops
            ' the accept event below.
            If p_obj_doc Is Nothing Then
                lbl_mensaje.Text = ""
            End If

            If lbl_mensaje.Text = "" Then
                ' Signals the "cambioEstado" command to the parent with this record's id.
                MyBase.OnAceptar(Me, New System.Web.UI.WebControls.CommandEventArgs("cambioEstado", Me.a_int_idRegistro))
            End If
        End If
    End Sub
End Class
