' Implements a pop-up user control that moves a document to another status. The host sets it up by
' passing a "record|value" string to s_establecerParametro, which loads the status list and
' prepares labels, validators, client-side limits and permission-dependent attachment options. On
' accept, the control takes the document's in-use lock for the current user and applies the status
' change only when the chosen status differs from the current one. It can also cancel a parent
' document, and it always releases the lock afterwards. The three status properties are kept in
' ViewState so they survive postbacks.
Imports samm_web
Imports System.Web.UI
Imports capadatos.samm_datos
Imports System.Web

Partial Class controles_doc_pop_cambiarEstado
    Inherits Componente

    ''' <summary>
    ''' WithEvents fields are tied to the markup controls with the same IDs, so the Handles clauses
    ''' on bti_aceptar and bti_actualizar below are connected to their Click events.
    ''' </summary>
    Protected WithEvents lbl_estado As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ftb_trm As Global.AjaxControlToolkit.FilteredTextBoxExtender
    Protected WithEvents span_adjuntar As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents chb_cancelaPadre As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lbl_fechamovimiento As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_maxNotas As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_correos As Global.System.Web.UI.WebControls.Label
    Protected WithEvents rev_correosAlternativos As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents chb_impresion As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chb_adjuntos As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents img_adjuntosEquipo As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chb_adjuntosEquipo As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents img_adjuntosModelo As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chb_adjuntosModelo As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents img_adjuntosFamilia As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chb_adjuntosFamilia As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents img_ItemsCotizacion As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents chb_ItemsCotizacion As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lbl_responderA As Global.System.Web.UI.WebControls.Label
    Protected WithEvents div_envios As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents bti_aceptar As Global.controles.BotonImagen
    Protected WithEvents vlsFormulario As Global.System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents pnl_comentario As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents bti_actualizar As Global.controles.BotonImagen

#Region "Propiedades"

    ''' <summary>
    ''' Backed by ViewState so the value survives postbacks; if it was never set, CInt(Nothing)
    ''' returns 0.
    ''' </summary>
    Public Property a_int_idEstado() As Integer
        Get
            Return CInt(ViewState.Item("a_int_idEstado"))
        End Get
        Set(ByVal Value As Integer)
            ViewState.Item("a_int_idEstado") = Value
        End Set
    End Property

    Public Property a_int_alquiler() As Integer
        Get
            Return CInt(ViewState.Item("a_int_alquiler"))
        End Get
        Set(ByVal Value As Integer)
            ViewState.Item("a_int_alquiler") = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned as a String, not a Boolean, whatever its prefix suggests.
    ''' </summary>
    Public Property a_bol_editaMoneda() As String
        Get
            Return CStr(ViewState.Item("a_bol_editaMoneda"))
        End Get
        Set(ByVal Value As String)
            ViewState.Item("a_bol_editaMoneda") = Value
        End Set
    End Property

    ''' <summary>
    ''' If the value was never set, CBool(Nothing) yields False, so attachments count as off by
    ''' default.
    ''' </summary>
    Public Property a_bol_adjuntos() As Boolean
        Get
            Return CBool(ViewState.Item("a_bol_adjuntos"))
        End Get
        Set(ByVal Value As Boolean)
            ViewState.Item("a_bol_adjuntos") = Value
        End Set
    End Property

#End Region
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The script is registered only on the first request. The application version is appended
        ' as a query string, so a new version value produces a new script URL.
        If Not IsPostBack Then
            ' Registra el archivo con nombre
            ScriptManager.RegisterClientScriptInclude(Page, GetType(Page), "Documentos", "../../js/Documento/Documentos.js?" & samm_logica.Aplicacion.f_str_version())
        End If
    End Sub


    Protected Sub bti_aceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_aceptar.Click
        ' Clearing the message first stops text left over from an earlier postback from being
        ' shown as this click's outcome.
        lbl_mensaje.Text = ""
        Dim l_int_UsuarioAct As Integer = web.f_int_usuarioActual()

        ' With no record id (0), nothing is checked or changed, and the release step below also
        ' does nothing.
        If Me.a_int_idRegistro <> 0 Then
            Dim l_obj_Doc As doc_documento = New doc_documento(Me.a_int_idRegistro, l_int_UsuarioAct)
            ' An empty string means the current user now holds, or already held, the lock. Any
            ' other text is the reason the change is refused.
            lbl_mensaje.Text = f_str_verficarUsuario(l_obj_Doc, l_int_UsuarioAct)
            If lbl_mensaje.Text = "" Then

                ' Stored before the comparison so that the status-change logic reached through
                ' s_aceptar can read the chosen status from this property.
                Me.a_int_idEstado = CInt(Me.drp_estados.SelectedValue)

                ' Choosing the document's current status is refused with a message, so an
                ' unchanged status is never written again.
                If l_obj_Doc.a_int_id_estadoTipoDocumento <> Me.a_int_idEstado Then
                    s_aceptar()
                Else
                    lbl_mensaje.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas", "cambioEstado")
                End If
            End If

        End If
        ' Runs on every click, whichever branch was taken, including a failed lock check or an
        ' unchanged status. It releases the document only when the current user holds it.
        s_desasignar(l_int_UsuarioAct)
    End Sub

    ''' <summary>
    ''' Lock rule: if no one holds the document (0), it is claimed for the current user and saved.
    ''' If the current user already holds it, the result is empty. Otherwise the result names the
    ''' other user. The return value is also left in lbl_mensaje.
    ''' </summary>
    Private Function f_str_verficarUsuario(ByVal p_obj_doc As doc_documento, ByVal p_int_UsuarioAct As Integer) As String
        If p_obj_doc.a_int_id_usuario_enUso = 0 Then
            p_obj_doc.a_int_id_usuario_enUso = p_int_UsuarioAct
            p_obj_doc.f_strActualizar(Nothing)
        ElseIf p_obj_doc.a_int_id_usuario_enUso = p_int_UsuarioAct Then
            lbl_mensaje.Text = ""
        Else
            Dim l_int_usuario As seg_usuario = New seg_usuario(p_obj_doc.a_int_id_usuario_enUso, p_int_UsuarioAct)
            lbl_mensaje.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas", "usuarioEnUso") & ": " & l_int_usuario.a_str_nombre
        End If
        Return lbl_mensaje.Text
    End Function

    ''' <summary>
    ''' Reloads the document instead of reusing the caller's copy, and clears the lock only when it
    ''' belongs to p_int, so another user's lock is never released.
    ''' </summary>
    Public Sub s_desasignar(ByVal p_int As Integer)
        If Me.a_int_idRegistro <> 0 Then
            Dim l_obj_Doc As doc_documento = New doc_documento(Me.a_int_idRegistro, p_int)
            If l_obj_Doc.a_int_id_usuario_enUso = p_int Then
                l_obj_Doc.a_int_id_usuario_enUso = 0
                l_obj_Doc.f_strActualizar(Nothing)
            End If
        End If
    End Sub

    Private Sub s_aceptar()

        ' The status change runs first, and the parent is cancelled only afterwards. Both the
        ' checkbox and the business rule must allow it, so a checked box is ignored when
        ' cancelling is not permitted.
        s_cambiarDeEstado()
        If chb_cancelaPadre.Checked And samm_logica.Documento.f_bol_puedeCancelarPadre(Me.a_int_idRegistro) Then
            ' The document is loaded again after the status change, so the id passed on is read
            ' from its saved state.
            Dim l_obj_doc As New doc_documento(Me.a_int_idRegistro, web.f_int_usuarioActual())
            s_cancelarPadre(l_obj_doc.a_int_id_documento)
        End If
    End Sub

    Protected Sub bti_actualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizar.Click
        ' The main document id is read from a label's text; CInt throws if that text is empty or
        ' not numeric.
        Dim l_int_IdDocumento As Integer = CInt(lbl_docPrincipal.Text)
        Dim l_obj_Doc As New samm_logica.Documento
        ' Company-specific table names for documents, configuration and status types are resolved
        ' here and passed in, together with the ACTUALIZAR mode.
        Dim l_str_respuesta As String = l_obj_Doc.f_str_actualizarDocumentosDespuesDePreguntar(l_int_IdDocumento, web.f_str_licencia(True), web.f_str_empresaActual("doc_documento"), web.f_int_usuarioActual(), web.f_str_empresaActual("gen_config"), web.f_str_empresaActual("doc_estadoTipoDocumento"), samm_logica.enu_actualizaDocumentosPadre.ACTUALIZAR)

        Me.s_manejoDeMensajes(l_str_respuesta, Nothing)

    End Sub
    ''' <summary>
    ''' Parameter format is "record|value". For example, "125|3" sets the record to 125 and loads
    ''' statuses with 3, while "125" loads them with 0. An empty string leaves the control as it is.
    ''' </summary>
    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        MyBase.s_establecerParametro(p_str)

        If p_str <> "" Then
            ' Split is called up to three times on the same string. Only the first two segments
            ' are used, and any further segments are ignored.
            Me.a_int_idRegistro = CInt(p_str.Split("|"c)(0))
            If p_str.Split("|"c).Length > 1 Then
                Me.s_cargarEstados(CInt(p_str.Split("|"c)(1)))
            Else
                Me.s_cargarEstados(0)
            End If

            ' Runs after the record id is set, because the document and attachment lookups depend
            ' on it.
            s_inicializarControles()

        End If

    End Sub

    Private Sub s_inicializarControles()
        Dim l_obj_Seg As New samm_logica.Seguridad
        ' The single attachment permission checked here controls whether every attachment, print
        ' and comment checkbox is visible.
        l_obj_Seg.s_setPermisos(CInt(web.f_str_rolActual()))
        Dim l_bol_adjuntarX As Boolean = l_obj_Seg.f_bln_tienePermiso("pop_archivos", "adjuntarArchivo")

        ' The maximum length of the notes column is read from the database and later passed to the
        ' client-side character limiter.
        Dim l_int_Notas As Integer = columnas.f_int_tamanoColumna("doc_documento_estadoTipoDocumento", "notas")
        ' The document is loaded with -1 in place of the current user id.
        Dim obj_docAlq As New doc_documento(Me.a_int_idRegistro, -1)

        lbl_estado.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "pasarDocumentoAEstado")
        chk_visita.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "desasociarVisita")
        chk_alquiler.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "desasociarAlquiler")
        lbl_fechamovimiento.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_alq", "fechamovimiento")
        lbl_responderA.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas", "respondera")

        DirectCast(fec_remision, samm_controles.fechaAvanzada).FechaSeleccionada = obj_docAlq.a_dat_fechaSugerida_fh

        ' For quotations, the reply-to address is the advisor's email. For every other document
        ' type it is the current user's email.
        If obj_docAlq.a_int_id_tipodocumento() = enu_seg_documento.COTIZACION Then
            Dim id_cot As New doc_documento_cotizacion(Me.a_int_idRegistro, -1)
            Dim obj As New seg_usuario(id_cot.a_int_id_usuario_asesor, -1)
            txt_respondera.Text = obj.a_str_email
        Else
            Dim obj As New seg_usuario(web.f_int_usuarioActual(), -1)
            txt_respondera.Text = obj.a_str_email
        End If

        lbl_mensaje.Text = ""
        ' Rows are kept Visible on the server but styled display:none, so they are still rendered
        ' and client script can show them. Visible = False would leave them out of the page
        ' entirely.
        tr_visita.Visible = True
        tr_visita.Style.Item("display") = "none"
        tr_alquiler.Visible = True
        span_adjuntar.Style.Item("display") = "none"
        tr_alquiler.Style.Item("display") = "none"

        tr_remisionALQ.Visible = True
        tr_remisionALQ.Style.Item("display") = "none"
        chb_cancelaPadre.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "cancelaPadre")
        chb_cancelaPadre.Visible = samm_logica.Documento.f_bol_puedeCancelarPadre(Me.a_int_idRegistro)
        tr_cancelaPadre.Style.Item("display") = "none"
        lbl_correos.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", "seleccionarEmails")

        s_esconderMostrarCampos()

        ' Only the current culture's currency decimal separator is allowed as the extra character
        ' in the exchange-rate box.
        ftb_trm.ValidChars = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator

        ' When that separator is a comma, an additional keypress handler is attached so comma
        ' input is handled on the client.
        If ftb_trm.ValidChars = "," Then
            txt_trm.Attributes.Item("onkeypress") = "javascript:pulsaNumero(event,this.id);"
        End If

        ' Accepts one or more addresses separated by commas, with optional whitespace around each
        ' comma.
        rev_correosAlternativos.ValidationExpression = "((([\w-\.]+)@((?:[\w-\.]+)+)([a-zA-Z]{2,4})\s*\,\s*)*)([\w-\.]+)@((?:[\w-\.]+)+)([a-zA-Z]{2,4})"
        rev_correosAlternativos.ErrorMessage = web.f_str_textoDesdeArchivoRecurso("res_mensajes", "formatoCorreoIncorrecto")
        rev_correosAlternativos.Enabled = True

        'Visibilidad de los documentos adjuntos
        cbl_impresion.Visible = l_bol_adjuntarX
        cbl_adjuntos.Visible = l_bol_adjuntarX
        cbl_adjuntosFamilia.Visible = l_bol_adjuntarX
        cbl_adjuntosEquipo.Visible = l_bol_adjuntarX
        cbl_adjuntosModelo.Visible = l_bol_adjuntarX

        chb_adjuntos.Visible = l_bol_adjuntarX
        chb_impresion.Visible = l_bol_adjuntarX

        chb_adjuntosEquipo.Visible = l_bol_adjuntarX
        chb_adjuntosModelo.Visible = l_bol_adjuntarX
        chb_adjuntosFamilia.Visible = l_bol_adjuntarX

        lbl_maxNotas.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", "textoLargo")
        lbl_maxNotas.Style.Item("display") = "none"

        ' The same check is attached to keypress, paste and blur. For example, if the column size
        ' is 500, each handler receives 500 and the comment checkbox's client id.
        txt_notas.Attributes("onKeypress") = "javascript:return maxCaracteres(this, event," & l_int_Notas & ",'" & chk_comentario.ClientID & "');"
        txt_notas.Attributes("onPaste") = "javascript:return maxCaracteres(this, event," & l_int_Notas & ",'" & chk_comentario.ClientID & "');"
        txt_notas.Attributes("onblur") = "javascript:return maxCaracteres(this, event," & l_int_Notas & ",'" & chk_comentario.ClientID & "');"

        ' The save-comment option follows the attachment permission, like the attachment
        ' checkboxes above.
        chk_comentario.Visible = l_bol_adjuntarX
        chk_comentario.Text = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "guardarComentario")

        chk_adjuntar.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "lbl_adjuntarDocumento")

    End Sub

End Class
