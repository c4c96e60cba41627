' Stands in for the application's document page, which hosts the pop-ups, and for its sign-in: each
' request puts the user of ?u= (default 1), with that user's company (eid) and role (id_rol) from
' seg_usuario, into the session. ?d= is the document (or the pop-up's "id|estado"), ?pop= the pop-up
' (cambiarEstado, calcularInventario).

''' <summary>The document page: the document, its state and items, and the pop-up named by ?pop=.</summary>
Public Class forms_doc_documento
    Inherits Page

    Protected WithEvents lbl_documento As Label
    Protected WithEvents lbl_estadoDocumento As Label
    Protected WithEvents grv_items As GridView
    Protected WithEvents plh_pop As PlaceHolder

    ''' <summary>The pop-up loaded on this request, or Nothing.</summary>
    Private a_ctl_pop As Componente

    ''' <summary>The pop-up's parameter, ?d= ("id" or "id|estado"; default 1).</summary>
    Private ReadOnly Property a_str_parametro As String
        Get
            Return If(Request.QueryString("d"), "1")
        End Get
    End Property

    ''' <summary>The document: the parameter's id.</summary>
    Private ReadOnly Property a_int_documento As Integer
        Get
            Return CInt(a_str_parametro.Split("|"c)(0))
        End Get
    End Property

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        s_iniciarSesion()
        Dim l_str_ruta As String = ""
        Select Case Request.QueryString("pop")
            Case "cambiarEstado" : l_str_ruta = "~/controles/doc/pop_cambiarEstado.ascx"
            Case "calcularInventario" : l_str_ruta = "~/controles/doc/pop_calcularInventario.ascx"
        End Select
        If l_str_ruta <> "" Then
            a_ctl_pop = CType(LoadControl(l_str_ruta), Componente)
            a_ctl_pop.ID = "pop"
            a_ctl_pop.a_obj_pop = New pop()
            AddHandler a_ctl_pop.Aceptar, AddressOf s_aceptarPop
            plh_pop.Controls.Add(a_ctl_pop)
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The pop-ups' script, on every request (the pop-up registers it on the first only).
        ScriptManager.RegisterClientScriptInclude(Me, GetType(Page), "Documentos", ResolveUrl("~/js/Documento/Documentos.js"))
        If Not IsPostBack And a_ctl_pop IsNot Nothing Then a_ctl_pop.s_establecerParametro(a_str_parametro)
    End Sub

    ''' <summary>Shows the document as it is after the pop-up's events (a changed state included).</summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        s_mostrarDocumento()
    End Sub

    ''' <summary>Signs in the user of ?u= (default 1) with that user's company and role.</summary>
    Private Sub s_iniciarSesion()
        Dim l_int_usuario As Integer = CInt(If(Request.QueryString("u"), "1"))
        Dim l_dtt As DataTable = capadatos.samm_datos.conexion.f_dtt_consultar("select eid, id_rol from seg_usuario where id=@p0", l_int_usuario)
        Session("id_usuario") = l_int_usuario
        Session("eid") = If(l_dtt.Rows.Count > 0, Convert.ToString(l_dtt.Rows(0)("eid")), "")
        Session("id_rol") = If(l_dtt.Rows.Count > 0, Convert.ToString(l_dtt.Rows(0)("id_rol")), "")
    End Sub

    ''' <summary>Shows the document, its state and its items.</summary>
    Private Sub s_mostrarDocumento()
        Dim l_dtt As DataTable = capadatos.samm_datos.conexion.f_dtt_consultar("select ifnull(d.prefijo,'') || '-' || ifnull(d.documento_numero,'') || ' ' || ifnull(d.documento,'') as documento, e.estadoTipoDocumento as estado" &
            " from doc_documento d left join doc_estadoTipoDocumento e on e.id=d.id_estadoTipoDocumento where d.id=@p0", a_int_documento)
        If l_dtt.Rows.Count > 0 Then
            lbl_documento.Text = Server.HtmlEncode(Convert.ToString(l_dtt.Rows(0)("documento")))
            lbl_estadoDocumento.Text = Server.HtmlEncode(Convert.ToString(l_dtt.Rows(0)("estado")))
        Else
            lbl_documento.Text = "No existe el documento " & a_int_documento
        End If
        grv_items.DataSource = capadatos.samm_datos.conexion.f_dtt_consultar("select i.itemdocumento as [Ítem], c.catalogo as [Catálogo], b.bodega as [Bodega], i.detalle as [Detalle], i.cantidadPlaneado as [Cantidad]" &
            " from doc_itemDocumento i left join cat_catalogo c on c.id=i.id_catalogo left join gen_bodega b on b.id=i.id_bodega where i.active=1 and i.id_documento=@p0 order by i.itemdocumento", a_int_documento)
        grv_items.DataBind()
    End Sub

    ''' <summary>
    ''' The pop-up finished: a state change shows at PreRender with the document; the counting pop-up
    ''' reloads its items (their new previous counts).
    ''' </summary>
    Private Sub s_aceptarPop(ByVal sender As Object, ByVal e As CommandEventArgs)
        If e.CommandName = "s_cargarPagina" Then CType(a_ctl_pop, controles_doc_pop_calcularInventario).s_funcionCargarGrilla()
    End Sub

End Class
