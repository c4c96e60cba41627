' Shows a popup grid of a document's items for an inventory count, pairing each item with its
' catalog-warehouse stock row and letting the user type a counted quantity per row.
' s_establecerParametro stores the document id and builds the grid through s_funcionCargarGrilla,
' which also wires a client script that previews counted minus stock as the adjustment. On accept,
' each changed row is saved with the typed text and a planned quantity of counted minus stock,
' then the container is told to reload the page.
Imports AjaxControlToolkit
Imports System.Web.UI.WebControls
Imports capadatos

Partial Class controles_doc_pop_calcularInventario
    Inherits Componente

    ''' <summary>
    ''' Kept in ViewState so the id set by s_establecerParametro is still there on later postbacks.
    ''' </summary>
    Public Property m_int_idDocumento() As Integer
        Get
            Return Me.ViewState("m_int_idDocumento")
        End Get
        Set(ByVal value As Integer)
            Me.ViewState("m_int_idDocumento") = value
        End Set
    End Property

    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        ' The string is converted implicitly to Integer here, while the base class and the popup
        ' receive it unchanged.
        m_int_idDocumento = p_str
        MyBase.s_establecerParametro(p_str)
        Me.a_obj_pop.a_str_parametro = p_str
        s_funcionCargarGrilla()
    End Sub

    Public Sub s_funcionCargarGrilla()
        Dim l_dtt_dato As DataTable = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento=" & m_int_idDocumento, "", "id,itemdocumento,gen_bodega_bodega,id_catalogo,id_bodega,detalle", samm_web.web.f_str_empresaActual)
        ' Extra column not returned by the query, defaulting to 0 on every row.
        l_dtt_dato.Columns.Add(New DataColumn("cantidad_ajuste", GetType(Integer)))
        l_dtt_dato.Columns.Item("cantidad_ajuste").DefaultValue = 0
        Me.grv_programacion.DataSource = l_dtt_dato
        Me.grv_programacion.DataBind()
        ' Stock rows only for catalogs whose subtype affects inventory and that appear in this
        ' document; the active one is picked per grid row below.
        Dim l_dtv_catalogo_bodega As DataView = New DataView(samm_datos.cat_catalogo_bodega.f_dttcat_catalogo_bodegas("cat_catalogo_id_subtipocatalogo in (select id from view_cat_subtipoCatalogo where cat_tipocatalogo_afectaInventario=1) and id_catalogo in (select id_catalogo from view_doc_itemdocumento where id_documento=" & m_int_idDocumento & ")", "1", "id_catalogo,id_bodega,gen_bodega_bodega as bodega, existencia, disponible, reservado, enOrdenes,localizacion,active", samm_web.web.f_str_empresaActual("cat_catalogo_bodega")))
        Dim l_txt_cantidadPlaneado As TextBox
        Dim l_lbl_cantidadPlaneada As Label
        Dim l_lbl_cantidadAjuste As Label
        Dim l_lbl_existencia As Label
        Dim l_lbl_bodega As Label
        Dim l_lbl_id As Label

        For Each l_grw_fila As GridViewRow In Me.grv_programacion.Rows
            l_txt_cantidadPlaneado = l_grw_fila.FindControl("txt_cantidadPlaneado")
            l_lbl_cantidadPlaneada = l_grw_fila.FindControl("lbl_cantidadPlaneada")
            l_lbl_cantidadAjuste = l_grw_fila.FindControl("lbl_cantidadAjuste")
            l_lbl_existencia = l_grw_fila.FindControl("lbl_existencia")
            l_lbl_bodega = l_grw_fila.FindControl("lbl_bodega")
            l_lbl_id = l_grw_fila.FindControl("lbl_id")
            ' Matches the grid row to its stock row by catalog and warehouse, and only the first
            ' match is used.
            l_dtv_catalogo_bodega.RowFilter = "id_catalogo=" & CType(l_grw_fila.FindControl("lbl_id_catalogo"), Label).Text & " and id_bodega=" & CType(l_grw_fila.FindControl("lbl_id_bodega"), Label).Text & " and active = 1"
            If l_dtv_catalogo_bodega.Count > 0 Then
                ' A warehouse id of 0 is shown as unassigned and the count box is disabled.
                If l_dtv_catalogo_bodega.Item(0).Item("id_bodega") = 0 Then
                    l_lbl_bodega.Visible = True
                    l_lbl_bodega.Text = "No asignada"
                    l_lbl_bodega.CssClass = "lbl_mensaje"
                    l_txt_cantidadPlaneado.Enabled = False
                Else
                    l_txt_cantidadPlaneado.Enabled = True
                    l_lbl_bodega.Visible = True
                    l_lbl_bodega.Text = l_dtv_catalogo_bodega.Item(0).Item("bodega") & " " & l_dtv_catalogo_bodega.Item(0).Item("localizacion")
                    l_lbl_bodega.CssClass = "lbl"
                    ' Stock is written with a dot decimal so the client script and the accept
                    ' handler can parse it.
                    l_lbl_existencia.Text = l_dtv_catalogo_bodega.Item(0).Item("existencia").ToString.Replace(",", ".")
                End If
            Else
                ' No active stock row exists for this catalog and warehouse, so counting is
                ' disabled.
                l_lbl_bodega.Visible = True
                l_lbl_bodega.Text = "No tiene bodega el catalogo"
                l_txt_cantidadPlaneado.Enabled = False
            End If
            ' The row's stock is embedded as a literal number; on each key press the typed count,
            ' with comma or dot, minus stock goes into the adjustment label, e.g. typing 12,5 with
            ' stock 10 shows 2.50.
            l_txt_cantidadPlaneado.Attributes("onkeyup") = "(function(e,o){var cf=Number.parseFloat(o.value.replace(',','.')).toFixed(2);var ex=Number.parseFloat(" & l_lbl_existencia.Text.Replace(",", ".") & ").toFixed(2);document.getElementById('" & l_lbl_cantidadAjuste.ClientID & "').innerHTML=Number.parseFloat(cf-ex).toFixed(2);return false;})(arguments[0],this);return false;"
        Next
    End Sub

    Protected Sub bti_aceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_aceptar.Click
        Dim l_doc_itemDocumento As samm_datos.doc_itemDocumento = Nothing
        Dim l_txt_cantidadPlaneado As TextBox
        Dim l_lbl_cantidadPrevia As Label
        Dim l_lbl_existencia As Label
        Dim l_lbl_id As Label
        Dim l_str_separadorDecimal As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        For Each l_grw_fila As GridViewRow In Me.grv_programacion.Rows
            l_txt_cantidadPlaneado = l_grw_fila.FindControl("txt_cantidadPlaneado")
            l_lbl_cantidadPrevia = l_grw_fila.FindControl("lbl_conteoPrevio")
            ' Rows whose typed count equals the previous count label are skipped, so only edited
            ' rows are saved.
            If l_txt_cantidadPlaneado.Text = l_lbl_cantidadPrevia.Text Then
                Continue For
            End If
            l_lbl_id = l_grw_fila.FindControl("lbl_id")
            l_lbl_existencia = l_grw_fila.FindControl("lbl_existencia")
            l_doc_itemDocumento = New samm_datos.doc_itemDocumento(l_lbl_id.Text, samm_web.web.f_str_empresaActual)
            l_doc_itemDocumento.a_str_detalle = l_txt_cantidadPlaneado.Text
            ' Either "," or "." is read as the decimal separator; a cleared count plans no adjustment.
            l_doc_itemDocumento.a_dbl_cantidadPlaneado = If(l_txt_cantidadPlaneado.Text.Trim() = "", 0, Convert.ToDouble(l_txt_cantidadPlaneado.Text.Replace(",", ".").Replace(".", l_str_separadorDecimal)) - Convert.ToDouble(l_lbl_existencia.Text.Replace(",", ".").Replace(".", l_str_separadorDecimal)))
            ' Each changed item is saved on its own; e.g. a count of 7 against stock 10 stores a
            ' planned quantity of -3.
            l_doc_itemDocumento.f_strActualizar(Nothing)
        Next
        ' Runs once after all rows are processed, signalling the container with the s_cargarPagina
        ' command.
        MyBase.OnAceptar(Me, New CommandEventArgs("s_cargarPagina", True))
    End Sub

End Class
