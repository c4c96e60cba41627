' Fills the check-box lists of a document state-change popup. The lists are the document's own
' attachments, the attachments of its equipment, of that equipment's catalog model and of the
' model's family, the print reports, and the files of the document's active items. A general
' parameter decides where attachments come from: when it is "0" they are read from folders under
' ../../archivos, and otherwise through f_dtt_archivosXTabla with a table name and record id. The
' equipment, model and family lookups form a chain in which each level loads only when the id from
' the level above is positive. After the tables are built, each icon gets an onclick handler when
' its table has rows, and the lists are bound. Report items are preselected from the email
' templates, and attachment items are rewritten as HTML links.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports samm_web.web
Imports samm_logica
Imports samm_logica.Aplicacion
Imports samm_componentes.Componente
Imports capadatos.samm_datos

Partial Public Class controles_doc_pop_cambiarEstado
    Inherits Componente

#Region "Carga de DATA"
    Private Sub s_cargarArchivosAdjuntos(ByVal p_int_id_subtipoDocumento As Integer)
        Dim dtt_archivosAdjuntos As New DataTable
        Dim dtt_archivosAdjuntosEquipo As New DataTable
        Dim dtt_archivosAdjuntosFamilia As New DataTable
        Dim dtt_archivosAdjuntosModelo As New DataTable
        Dim dtt_archivosImpresion As New DataTable
        Dim dtt_ItemsCotizacion As New DataTable
        ' No New here, so these stay Nothing until a lookup assigns them; later checks test for
        ' Nothing before Rows.
        Dim dtt_modelosImpresion As DataTable
        ' Starts as an empty table with no columns. The first item folder that returns a table
        ' replaces it, and later folders are merged into it.
        Dim dtt_ItemsEnviar As New DataTable
        Dim dtt_itemCotizacionEnviar As New DataTable
        Dim dtt_archivosItem As DataTable
        Dim str_carpetaLocal As String = ""
        Dim obj_catalogo_detalle As cat_catalogo = Nothing
        Dim idequipo As Integer = 0
        Dim enviarItemsCotizacion As Boolean = False
        Dim obj_seg As New samm_logica.Seguridad
        ' CInt on the current role string throws if the role is not numeric.
        obj_seg.s_setPermisos(CInt(f_str_rolActual()))

        ' An empty string means the parameter is not set, so every CBool below is guarded by a ""
        ' check. Any other value must convert with CBool ("True", "False" or a number), or CBool
        ' throws InvalidCastException.
        Dim str_enviarItemsCotizacionEstado = samm_logica.Aplicacion.f_str_parametroGeneral(samm_logica.enu_config.boolean_enviarItemsCotizacion_cambiarEstado.ToString, "documentos", f_str_empresaActual())

        img_ItemsCotizacion.Visible = False

        '                                         DATA ITEMS COTIZACION_CAMBIAR DE ESTADO
        ''-----------------------------------------------------------------------------------------------------------------------
        If str_enviarItemsCotizacionEstado <> "" Then

            If CBool(str_enviarItemsCotizacionEstado) = True Then

                dtt_itemCotizacionEnviar = doc_itemDocumento.f_dttdoc_itemDocumentos("id_documento in(" & a_int_idRegistro & ") and active =1", "", "", "")

                img_ItemsCotizacion.Visible = True

            End If

        End If
        Dim obj_documento As doc_documento = New doc_documento(a_int_idRegistro, -1)

        ' Or is not short-circuiting, so all three comparisons run. Any one match turns the flag
        ' on.
        If obj_documento.a_int_id_subtipoDocumento = 4 Or obj_documento.a_int_id_subtipoDocumento = 1 Or obj_documento.a_int_id_subtipoDocumento = 2 Then
            enviarItemsCotizacion = True
        End If
        dtt_modelosImpresion = gen_envioCorreo.f_dttgen_envioCorreos(" envioCorreo_codigo like  '4_%'  and estrategia > 0 and id_subTipoDocumento=" & p_int_id_subtipoDocumento, "", "", f_str_empresaActual("gen_envioCorreo"))
        dtt_archivosImpresion = rep_reporte_categoria.f_dttrep_reporte_categorias("rep_categoria_id_categoria=1 and reporte_categoria = '" & New doc_subtipoDocumento(New doc_documento(a_int_idRegistro, -1).a_int_id_subtipoDocumento(), -1).a_str_subtipoDocumento_codigo & "'", "", "id_reporte as id,rep_reporte_reporte as reporte,rep_reporte_reporte_codigo as codigo", f_str_empresaActual("rep_reporte"))

        If Aplicacion.f_str_parametroGeneral(enu_config.tipoFuncionamiento.ToString, "general", f_str_empresaActual("gen_config")) = "0" Then

            ' The folder name comes from the page name. For example, RawUrl
            ' "/app/doc/page.aspx?id=7" is cut at "?", its last "/" segment "page.aspx" is split
            ' on ".aspx" to give "page", and id 7 yields "../../archivos/page/7". When the id is 0
            ' or less, no subfolder is appended.
            dtt_archivosAdjuntos = f_dtt_archivosXcarpeta("../../archivos/" & Split(Request.RawUrl.Split("?")(0).Split("/")(Request.RawUrl.Split("?")(0).Split("/").Length - 1), ".aspx")(0) & IIf(a_int_idRegistro > 0, "/" & a_int_idRegistro, ""))
            If obj_documento.a_int_id_tipodocumento() = 4 Then
                'arma la carpeta de donde se toman los archivos local
                'solo para cotizaciones
                If str_enviarItemsCotizacionEstado <> "" Then

                    If CBool(str_enviarItemsCotizacionEstado) = True Then

                        ' One pass per active item. Its catalog type picks a folder: 1 equipo, 2
                        ' repuesto, 3 actividad, 4 tempario, 5 producto, 6 otro. Any other type
                        ' leaves the folder empty and the item is skipped.
                        For Each dtr_fila As DataRow In dtt_itemCotizacionEnviar.Rows



                            ' Reset on every item so a type with no mapping does not reuse the
                            ' previous item's folder.
                            str_carpetaLocal = ""
                            obj_catalogo_detalle = New cat_catalogo(dtr_fila("id_catalogo"), -1)

                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 3 Then
                                str_carpetaLocal = "../../archivos/cat_catalogo_actividad/" & dtr_fila("id_catalogo")
                            End If
                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 1 Then
                                str_carpetaLocal = "../../archivos/cat_catalogo_equipo/" & dtr_fila("id_catalogo")
                            End If
                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 6 Then
                                str_carpetaLocal = "../../archivos/cat_catalogo_otro/" & dtr_fila("id_catalogo")
                            End If
                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 5 Then
                                str_carpetaLocal = "../../archivos/cat_catalogo_producto/" & dtr_fila("id_catalogo")
                            End If
                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 2 Then
                                str_carpetaLocal = "../../archivos/cat_catalogo_repuesto/" & dtr_fila("id_catalogo")
                            End If

                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 4 Then
                                str_carpetaLocal = "../../archivos/cat_catalogo_tempario/" & dtr_fila("id_catalogo")
                            End If


                            ' While the accumulator still has no rows, the item's table is taken
                            ' over directly. If a folder returns Nothing or an empty table, the
                            ' next item is tried the same way.
                            If dtt_ItemsEnviar.Rows.Count = 0 Then
                                If str_carpetaLocal <> "" Then

                                    dtt_archivosItem = f_dtt_archivosXcarpeta(str_carpetaLocal)

                                    If dtt_archivosItem IsNot Nothing Then
                                        For Each dtr_fila2 As DataRow In dtt_archivosItem.Rows

                                            ' The item number is prefixed to the display name. For
                                            ' example, item "3" with file "manual.pdf" shows as
                                            ' "3-manual.pdf". Only the archivo column changes; the
                                            ' link value is left as it is.
                                            dtr_fila2("archivo") = dtr_fila("itemdocumento") & "-" & dtr_fila2("archivo")

                                        Next
                                        ' Assignment takes over this table and its schema. Later
                                        ' items are merged into it rather than replacing it.
                                        dtt_ItemsEnviar = dtt_archivosItem

                                    End If

                                End If

                            Else

                                If str_carpetaLocal <> "" Then

                                    dtt_archivosItem = f_dtt_archivosXcarpeta(str_carpetaLocal)


                                    If dtt_archivosItem IsNot Nothing Then
                                        For Each dtr_fila2 As DataRow In dtt_archivosItem.Rows

                                            dtr_fila2("archivo") = dtr_fila("itemdocumento") & "-" & dtr_fila2("archivo")

                                        Next

                                        ' A copy is merged, so dtt_archivosItem can be reassigned
                                        ' on the next item without touching the accumulated rows.
                                        dtt_ItemsEnviar.Merge(dtt_archivosItem.Copy)

                                    End If

                                End If


                            End If

                        Next

                    End If

                End If



                ' This is the chain for quotations: equipment files, then the model catalog, then
                ' the family. Each level loads only when the id from the level above is positive,
                ' so the IIf inside always takes its first branch. When there is no equipment, the
                ' flag is cleared and the three lists stay unbound.
                If enviarItemsCotizacion = True Then
                    Dim obj_docCot As New doc_documento_cotizacion(obj_documento.a_int_id, -1)
                    If obj_docCot.a_int_id_equipo > 0 Then
                        dtt_archivosAdjuntosEquipo = f_dtt_archivosXcarpeta("../../archivos/equ_equipo" & IIf(obj_docCot.a_int_id_equipo > 0, "/" & obj_docCot.a_int_id_equipo, ""))
                        'OBJETO EQUIPO
                        Dim obj_equipo As New equ_equipo(obj_docCot.a_int_id_equipo, -1)
                        If obj_equipo.a_int_id_catalogo_equipo > 0 Then
                            'CARGA RDA DE ARCHIVOS ADJUNTO DEL EQUIPO
                            dtt_archivosAdjuntosModelo = f_dtt_archivosXcarpeta("../../archivos/cat_catalogo_equipo" & IIf(obj_equipo.a_int_id_catalogo_equipo > 0, "/" & obj_equipo.a_int_id_catalogo_equipo, ""))
                            'OBJETO CATALOGO DEL EQUIPO
                            Dim obj_modelo As New cat_catalogo_equipo(obj_equipo.a_int_id_catalogo_equipo, -1)
                            If obj_modelo.a_int_id_familia > 0 Then
                                dtt_archivosAdjuntosFamilia = f_dtt_archivosXcarpeta("../../archivos/gen_familia" & IIf(obj_modelo.a_int_id_familia > 0, "/" & obj_modelo.a_int_id_familia, ""))
                            End If
                            ' Setting these variables to Nothing only drops the local references.
                            obj_modelo = Nothing
                        End If
                        obj_equipo = Nothing
                    Else
                        enviarItemsCotizacion = False
                    End If
                    obj_docCot = Nothing
                End If

                ' The same equipment, model and family chain as above, started from the work-order
                ' record with the same document id.
                If obj_documento.a_int_id_tipodocumento() = 2 Then
                    Dim obj_dco_ot As New doc_documento_ot(obj_documento.a_int_id(), -1)
                    If obj_dco_ot.a_int_id_equipo > 0 Then
                        dtt_archivosAdjuntosEquipo = f_dtt_archivosXcarpeta("../../archivos/equ_equipo" & IIf(obj_dco_ot.a_int_id_equipo > 0, "/" & obj_dco_ot.a_int_id_equipo, ""))
                        'OBJETO EQUIPO
                        Dim obj_equipo As New equ_equipo(obj_dco_ot.a_int_id_equipo, -1)
                        If obj_equipo.a_int_id_catalogo_equipo > 0 Then
                            'CARGA RDA DE ARCHIVOS ADJUNTO DEL EQUIPO
                            dtt_archivosAdjuntosModelo = f_dtt_archivosXcarpeta("../../archivos/cat_catalogo_equipo" & IIf(obj_equipo.a_int_id_catalogo_equipo > 0, "/" & obj_equipo.a_int_id_catalogo_equipo, ""))
                            'OBJETO CATALOGO DEL EQUIPO
                            Dim obj_modelo As New cat_catalogo_equipo(obj_equipo.a_int_id_catalogo_equipo, -1)
                            If obj_modelo.a_int_id_familia > 0 Then
                                dtt_archivosAdjuntosFamilia = f_dtt_archivosXcarpeta("../../archivos/gen_familia" & IIf(obj_modelo.a_int_id_familia > 0, "/" & obj_modelo.a_int_id_familia, ""))
                            End If
                            obj_modelo = Nothing
                        End If
                        obj_equipo = Nothing
                    Else
                        enviarItemsCotizacion = False
                    End If
                    obj_dco_ot = Nothing
                End If

                ' The same chain again, started from the request record with the same document id.
                If obj_documento.a_int_id_tipodocumento() = 1 Then
                    Dim obj_solicitud As New doc_documento_solicitud(obj_documento.a_int_id(), -1)
                    If obj_solicitud.a_int_id_equipo > 0 Then
                        dtt_archivosAdjuntosEquipo = f_dtt_archivosXcarpeta("../../archivos/equ_equipo" & IIf(obj_solicitud.a_int_id_equipo > 0, "/" & obj_solicitud.a_int_id_equipo, ""))
                        'OBJETO EQUIPO
                        Dim obj_equipo As New equ_equipo(obj_solicitud.a_int_id_equipo, -1)
                        If obj_equipo.a_int_id_catalogo_equipo > 0 Then
                            'CARGA RDA DE ARCHIVOS ADJUNTO DEL EQUIPO
                            dtt_archivosAdjuntosModelo = f_dtt_archivosXcarpeta("../../archivos/cat_catalogo_equipo" & IIf(obj_equipo.a_int_id_catalogo_equipo > 0, "/" & obj_equipo.a_int_id_catalogo_equipo, ""))
                            'OBJETO CATALOGO DEL EQUIPO
                            Dim obj_modelo As New cat_catalogo_equipo(obj_equipo.a_int_id_catalogo_equipo, -1)
                            If obj_modelo.a_int_id_familia > 0 Then
                                dtt_archivosAdjuntosFamilia = f_dtt_archivosXcarpeta("../../archivos/gen_familia" & IIf(obj_modelo.a_int_id_familia > 0, "/" & obj_modelo.a_int_id_familia, ""))
                            End If
                            obj_modelo = Nothing
                        End If
                        obj_equipo = Nothing
                    Else
                        enviarItemsCotizacion = False
                    End If
                    obj_solicitud = Nothing
                End If


            Else
                ' For documents that are not type 4, only the page-named folder of the record is
                ' read.
                dtt_archivosAdjuntos = f_dtt_archivosXcarpeta("../../archivos/" & Split(Request.RawUrl.Split("?")(0).Split("/")(Request.RawUrl.Split("?")(0).Split("/").Length - 1), ".aspx")(0) & IIf(a_int_idRegistro > 0, "/" & a_int_idRegistro, ""))
            End If


        Else
            ' In table mode, the page name (for example "page" from ".../page.aspx?x=1") and the
            ' record id are passed instead of a folder path.
            dtt_archivosAdjuntos = f_dtt_archivosXTabla(Split(Request.RawUrl.Split("?")(0).Split("/")(Request.RawUrl.Split("?")(0).Split("/").Length - 1), ".aspx")(0), a_int_idRegistro)
            'solo para cotizaciones

            If obj_documento.a_int_id_tipodocumento() = 4 Then

                If str_enviarItemsCotizacionEstado <> "" Then

                    If CBool(str_enviarItemsCotizacionEstado) = True Then

                        ' The same per-item loop as the folder branch. Here the catalog type maps
                        ' to a table name, and files are looked up by that table and the item's
                        ' id_catalogo.
                        For Each dtr_fila As DataRow In dtt_itemCotizacionEnviar.Rows
                            str_carpetaLocal = ""
                            obj_catalogo_detalle = New cat_catalogo(dtr_fila("id_catalogo"), -1)

                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 3 Then
                                str_carpetaLocal = "cat_catalogo_actividad"
                            End If
                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 1 Then
                                str_carpetaLocal = "cat_catalogo_equipo"
                            End If
                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 6 Then
                                str_carpetaLocal = "cat_catalogo_otro"

                            End If
                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 5 Then
                                str_carpetaLocal = "cat_catalogo_producto"
                            End If
                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 2 Then
                                str_carpetaLocal = "cat_catalogo_repuesto"
                            End If

                            If obj_catalogo_detalle.a_int_id_tipoCatalogo() = 4 Then
                                str_carpetaLocal = "cat_catalogo_tempario"

                            End If

                            If dtt_ItemsEnviar.Rows.Count = 0 Then

                                If str_carpetaLocal <> "" Then

                                    dtt_archivosItem = f_dtt_archivosXTabla(str_carpetaLocal, dtr_fila("id_catalogo"))

                                    For Each dtr_fila2 As DataRow In dtt_archivosItem.Rows

                                        ' The item number is prefixed here just as in the folder
                                        ' branch, so both modes display names like "3-manual.pdf".
                                        dtr_fila2("archivo") = dtr_fila("itemdocumento") & "-" & dtr_fila2("archivo")

                                    Next

                                    dtt_ItemsEnviar = dtt_archivosItem

                                End If


                            Else

                                If str_carpetaLocal <> "" Then

                                    dtt_archivosItem = f_dtt_archivosXTabla(str_carpetaLocal, dtr_fila("id_catalogo"))

                                    For Each dtr_fila2 As DataRow In dtt_archivosItem.Rows

                                        dtr_fila2("archivo") = dtr_fila("itemdocumento") & "-" & dtr_fila2("archivo")

                                    Next

                                    ' Merging a copy keeps the accumulated rows independent of the
                                    ' per-item table.
                                    dtt_ItemsEnviar.Merge(dtt_archivosItem.Copy)

                                End If

                            End If


                        Next


                    End If

                End If



                ' The equipment chain in table mode: equ_equipo, then cat_catalogo_equipo, then
                ' gen_familia, each keyed by the id found at the level above.
                If enviarItemsCotizacion = True Then
                    Dim obj_docCot As New doc_documento_cotizacion(obj_documento.a_int_id, -1)
                    If obj_docCot.a_int_id_equipo > 0 Then
                        dtt_archivosAdjuntosEquipo = f_dtt_archivosXTabla("equ_equipo", obj_docCot.a_int_id_equipo)
                        'OBJETO EQUIPO
                        Dim obj_equipo As New equ_equipo(obj_docCot.a_int_id_equipo, -1)
                        If obj_equipo.a_int_id_catalogo_equipo > 0 Then
                            'CARGA RDA DE ARCHIVOS ADJUNTO DEL EQUIPO
                            dtt_archivosAdjuntosModelo = f_dtt_archivosXTabla("cat_catalogo_equipo", obj_equipo.a_int_id_catalogo_equipo)
                            'OBJETO CATALOGO DEL EQUIPO
                            Dim obj_modelo As New cat_catalogo_equipo(obj_equipo.a_int_id_catalogo_equipo, -1)
                            If obj_modelo.a_int_id_familia > 0 Then
                                dtt_archivosAdjuntosFamilia = f_dtt_archivosXTabla("gen_familia", obj_modelo.a_int_id_familia)
                            End If
                            obj_modelo = Nothing
                        End If
                        obj_equipo = Nothing
                    Else
                        enviarItemsCotizacion = False
                    End If
                    obj_docCot = Nothing
                End If

                ' The table-mode chain started from the work-order record.
                If obj_documento.a_int_id_tipodocumento() = 2 Then
                    Dim obj_dco_ot As New doc_documento_ot(obj_documento.a_int_id(), -1)
                    If obj_dco_ot.a_int_id_equipo > 0 Then
                        dtt_archivosAdjuntosEquipo = f_dtt_archivosXTabla("equ_equipo", obj_dco_ot.a_int_id_equipo)
                        'OBJETO EQUIPO
                        Dim obj_equipo As New equ_equipo(obj_dco_ot.a_int_id_equipo, -1)
                        If obj_equipo.a_int_id_catalogo_equipo > 0 Then
                            'CARGA RDA DE ARCHIVOS ADJUNTO DEL EQUIPO
                            dtt_archivosAdjuntosModelo = f_dtt_archivosXTabla("cat_catalogo_equipo", obj_equipo.a_int_id_catalogo_equipo)
                            'OBJETO CATALOGO DEL EQUIPO
                            Dim obj_modelo As New cat_catalogo_equipo(obj_equipo.a_int_id_catalogo_equipo, -1)
                            If obj_modelo.a_int_id_familia > 0 Then
                                dtt_archivosAdjuntosFamilia = f_dtt_archivosXTabla("gen_familia", obj_modelo.a_int_id_familia)
                            End If
                            obj_modelo = Nothing
                        End If
                        obj_equipo = Nothing
                    Else
                        enviarItemsCotizacion = False
                    End If
                    obj_dco_ot = Nothing
                End If

                ' The table-mode chain started from the request record.
                If obj_documento.a_int_id_tipodocumento() = 1 Then
                    Dim obj_solicitud As New doc_documento_solicitud(obj_documento.a_int_id(), -1)
                    If obj_solicitud.a_int_id_equipo > 0 Then
                        dtt_archivosAdjuntosEquipo = f_dtt_archivosXTabla("equ_equipo", obj_solicitud.a_int_id_equipo)
                        'OBJETO EQUIPO
                        Dim obj_equipo As New equ_equipo(obj_solicitud.a_int_id_equipo, -1)
                        If obj_equipo.a_int_id_catalogo_equipo > 0 Then
                            'CARGA RDA DE ARCHIVOS ADJUNTO DEL EQUIPO
                            dtt_archivosAdjuntosModelo = f_dtt_archivosXTabla("cat_catalogo_equipo", obj_equipo.a_int_id_catalogo_equipo)
                            'OBJETO CATALOGO DEL EQUIPO
                            Dim obj_modelo As New cat_catalogo_equipo(obj_equipo.a_int_id_catalogo_equipo, -1)
                            If obj_modelo.a_int_id_familia > 0 Then
                                dtt_archivosAdjuntosFamilia = f_dtt_archivosXTabla("gen_familia", obj_modelo.a_int_id_familia)
                            End If
                            obj_modelo = Nothing
                        End If
                        obj_equipo = Nothing
                    Else
                        enviarItemsCotizacion = False
                    End If
                    obj_solicitud = Nothing
                End If


            End If




        End If

        obj_documento = Nothing

        '        DOCUMENTO

        If dtt_archivosAdjuntos IsNot Nothing Then
            ' The onclick handler is attached only when files exist. s_verAdjunto receives the
            ' client ids of the icon and of its list.
            If dtt_archivosAdjuntos.Rows.Count > 0 Then
                img_adjuntos.Attributes("onclick") = "javascript:s_verAdjunto('" & img_adjuntos.ClientID & "','" & cbl_adjuntos.ClientID & "')"
            End If
        End If

        If dtt_archivosAdjuntosEquipo IsNot Nothing Then
            If dtt_archivosAdjuntosEquipo.Rows.Count > 0 Then
                ' The same wiring for the equipment list.
                img_adjuntosEquipo.Attributes("onclick") = "javascript:s_verAdjunto('" & img_adjuntosEquipo.ClientID & "','" & cbl_adjuntosEquipo.ClientID & "')"
            End If
        End If

        If dtt_archivosAdjuntosModelo IsNot Nothing Then
            If dtt_archivosAdjuntosModelo.Rows.Count > 0 Then
                ' The same wiring for the model list.
                img_adjuntosModelo.Attributes("onclick") = "javascript:s_verAdjunto('" & img_adjuntosModelo.ClientID & "','" & cbl_adjuntosModelo.ClientID & "')"
            End If
        End If

        If dtt_archivosAdjuntosFamilia IsNot Nothing Then
            If dtt_archivosAdjuntosFamilia.Rows.Count > 0 Then
                ' The same wiring for the family list.
                img_adjuntosFamilia.Attributes("onclick") = "javascript:s_verAdjunto('" & img_adjuntosFamilia.ClientID & "','" & cbl_adjuntosFamilia.ClientID & "')"
            End If
        End If

        'REPORTES MODELOS DE IMPRESION
        If dtt_archivosImpresion IsNot Nothing Then
            If dtt_archivosImpresion.Rows.Count > 0 Then
                ' The same wiring for the print reports.
                img_impresion.Attributes("onclick") = "javascript:s_verAdjunto('" & img_impresion.ClientID & "','" & cbl_impresion.ClientID & "')"
            End If
        End If

        If dtt_itemCotizacionEnviar IsNot Nothing Then
            ' This tests the item rows, not the item files in dtt_ItemsEnviar. The handler can
            ' therefore be attached even when no item files were found.
            If dtt_itemCotizacionEnviar.Rows.Count > 0 Then
                img_ItemsCotizacion.Attributes("onclick") = "javascript:s_verAdjunto('" & img_ItemsCotizacion.ClientID & "','" & cbl_ItemsCotizacion.ClientID & "')"
            End If
        End If
        ' The label joins the attachments resource text with the document metadata label.
        chb_adjuntos.Text = "<b>" & f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "archivosAdjuntos") & " " & f_str_textoDesdeArchivoRecurso("res_metadata", "doc_documento_documento") & "<b>"
        cbl_adjuntos.DataSource = dtt_archivosAdjuntos
        cbl_adjuntos.DataTextField = "archivo"
        cbl_adjuntos.DataValueField = "link"
        cbl_adjuntos.DataBind()

        ' When the flag is False, these three lists are neither labelled nor bound here.
        If enviarItemsCotizacion = True Then
            chb_adjuntosEquipo.Text = "<b>" & f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "archivosAdjuntos") & " " & f_str_textoDesdeArchivoRecurso("res_metadata", "equ_equipo_equipo") & "<b>"
            cbl_adjuntosEquipo.DataSource = dtt_archivosAdjuntosEquipo
            cbl_adjuntosEquipo.DataTextField = "archivo"
            cbl_adjuntosEquipo.DataValueField = "link"
            cbl_adjuntosEquipo.DataBind()

            chb_adjuntosModelo.Text = "<b>" & f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "archivosAdjuntos") & " " & f_str_textoDesdeArchivoRecurso("res_metadata", "cat_catalogo_equipo_atributo_id_catalogo_equipo") & "<b>"
            cbl_adjuntosModelo.DataSource = dtt_archivosAdjuntosModelo
            cbl_adjuntosModelo.DataTextField = "archivo"
            cbl_adjuntosModelo.DataValueField = "link"
            cbl_adjuntosModelo.DataBind()

            chb_adjuntosFamilia.Text = "<b>" & f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "archivosAdjuntos") & " " & f_str_textoDesdeArchivoRecurso("res_metadata", "cat_catalogo_id_familia") & "<b>"
            cbl_adjuntosFamilia.DataSource = dtt_archivosAdjuntosFamilia
            cbl_adjuntosFamilia.DataTextField = "archivo"
            cbl_adjuntosFamilia.DataValueField = "link"
            cbl_adjuntosFamilia.DataBind()
        End If


        'REPORTES
        chb_impresion.Text = "<b>" & f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "formatosImpresion") & "<b>"
        cbl_impresion.DataSource = dtt_archivosImpresion
        cbl_impresion.DataTextField = "reporte"
        cbl_impresion.DataValueField = "id"
        cbl_impresion.DataBind()

        img_ItemsCotizacion.Visible = False

        If str_enviarItemsCotizacionEstado <> "" Then

            If CBool(str_enviarItemsCotizacionEstado) = True Then

                ' dtt_ItemsEnviar always exists because it was created with New, so Rows.Count is
                ' read directly.
                If dtt_ItemsEnviar.Rows.Count > 0 Then
                    chb_ItemsCotizacion.Text = "<b>" & f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "archivositemscot") & "<b>"

                    cbl_ItemsCotizacion.DataSource = dtt_ItemsEnviar
                    cbl_ItemsCotizacion.DataTextField = "archivo"
                    cbl_ItemsCotizacion.DataValueField = "link"
                    cbl_ItemsCotizacion.DataBind()

                    ' Item names are HTML-encoded so that file names appear literally when the
                    ' list renders its text.
                    For Each lst_itemCot As ListItem In cbl_ItemsCotizacion.Items
                        lst_itemCot.Text = HttpUtility.HtmlEncode(lst_itemCot.Text)
                    Next

                    img_ItemsCotizacion.Visible = True

                End If

            End If

        End If

        Dim dtr_fila3 As DataRow()
        Dim int_contador As Integer

        ' Preselects reports. For each report item, template rows whose id_estadoTipoDocumento
        ' differs from the document's current state are picked, and the item is checked when its
        ' value equals a picked id_reporte. For example, with state 5 and template rows (state 5,
        ' report 10) and (state 6, report 11), only report 11 is checked.
        For Each lst_fila As ListItem In cbl_impresion.Items

            If dtt_modelosImpresion IsNot Nothing Then
                If dtt_modelosImpresion.Rows.Count > 0 Then

                    ' The document is reloaded and the filter re-run for every report item, but
                    ' the result is the same on each pass.
                    dtr_fila3 = dtt_modelosImpresion.Select("id_estadoTipoDocumento not in(" & New capadatos.samm_datos.doc_documento(a_int_idRegistro, -1).a_int_id_estadoTipoDocumento() & ") ")

                    For int_contador = 0 To dtr_fila3.Length - 1

                        ' The string item value is compared with the column value. Once an item is
                        ' checked, this loop never unchecks it.
                        If lst_fila.Value = dtr_fila3(int_contador)("id_reporte") Then
                            lst_fila.Selected = True
                        End If
                    Next

                End If
            End If

        Next


        ' Each attachment's text becomes a link that opens in a new tab. A value that already
        ' contains f_str_sitioWeb() is used as it is. Otherwise its first five characters are
        ' dropped and the site URL is prepended, so the value must be at least five characters
        ' long. For example, "../../archivos/page/7/a.pdf" becomes the site URL followed by
        ' "/archivos/page/7/a.pdf".
        For Each lst_item As ListItem In cbl_adjuntos.Items

            If lst_item.Value.IndexOf(f_str_sitioWeb()) <> -1 Then 'es vinculo
                ' Both the href and the name are HTML-encoded before they are placed into the
                ' anchor markup.
                lst_item.Text = "<a href='" & HttpUtility.HtmlEncode(lst_item.Value) & "' target='_blank' >" & HttpUtility.HtmlEncode(lst_item.Text) & "</a>  "
            Else
                lst_item.Text = "<a href='" & HttpUtility.HtmlEncode(f_str_sitioWeb() & lst_item.Value.Substring(5, lst_item.Value.Length - 5)) & "' target='_blank'>" & HttpUtility.HtmlEncode(lst_item.Text) & "</a>  "
            End If
        Next

        For Each lst_item As ListItem In cbl_adjuntosEquipo.Items

            If lst_item.Value.IndexOf(f_str_sitioWeb()) <> -1 Then 'es vinculo
                lst_item.Text = "<a href='" & HttpUtility.HtmlEncode(lst_item.Value) & "' target='_blank' >" & HttpUtility.HtmlEncode(lst_item.Text) & "</a>  "
            Else
                lst_item.Text = "<a href='" & HttpUtility.HtmlEncode(f_str_sitioWeb() & lst_item.Value.Substring(5, lst_item.Value.Length - 5)) & "' target='_blank'>" & HttpUtility.HtmlEncode(lst_item.Text) & "</a>  "
            End If
        Next

        ' The same link rewrite for model attachments.
        For Each lst_item As ListItem In cbl_adjuntosModelo.Items

            If lst_item.Value.IndexOf(f_str_sitioWeb()) <> -1 Then 'es vinculo
                lst_item.Text = "<a href='" & HttpUtility.HtmlEncode(lst_item.Value) & "' target='_blank' >" & HttpUtility.HtmlEncode(lst_item.Text) & "</a>  "
            Else
                lst_item.Text = "<a href='" & HttpUtility.HtmlEncode(f_str_sitioWeb() & lst_item.Value.Substring(5, lst_item.Value.Length - 5)) & "' target='_blank'>" & HttpUtility.HtmlEncode(lst_item.Text) & "</a>  "
            End If
        Next

        ' The same link rewrite for family attachments. The item-file and report lists are not
        ' rewritten as links.
        For Each lst_item As ListItem In cbl_adjuntosFamilia.Items

            If lst_item.Value.IndexOf(f_str_sitioWeb()) <> -1 Then 'es vinculo
                lst_item.Text = "<a href='" & HttpUtility.HtmlEncode(lst_item.Value) & "' target='_blank' >" & HttpUtility.HtmlEncode(lst_item.Text) & "</a>  "
            Else
                lst_item.Text = "<a href='" & HttpUtility.HtmlEncode(f_str_sitioWeb() & lst_item.Value.Substring(5, lst_item.Value.Length - 5)) & "' target='_blank'>" & HttpUtility.HtmlEncode(lst_item.Text) & "</a>  "
            End If
        Next

    End Sub
#End Region

End Class
