' Applies a state change to a document from a pop-up control, and can also send notifications with
' reports and attached files. s_cambiarDeEstado reads the form controls and checks the rules of
' the target state: an exchange rate for CER, and the cancellation checks for CAN. It then builds
' an e-mail table and two path lists, one of report paths and one of attachment paths. All of
' these go in one call to Documento.f_str_cambiarEstadoDocumentoAPI. Rental, visit and return
' follow-ups run only while the returned message stays empty, and the result is then handed to
' s_manejoDeMensajes. s_agregarArchivo stores a file's bytes as a gen_archivo record and is called
' from the report loop.
Imports System.Web
Imports System.Web.UI.WebControls
Imports capadatos.samm_datos
Imports samm_web.web
Imports samcore
Partial Public Class controles_doc_pop_cambiarEstado
    Inherits Componente

#Region "Controles"
    ''' <summary>
    ''' Its selected value becomes a_int_idEstado, the target state id used by every check and by
    ''' the final state-change call.
    ''' </summary>
    Protected WithEvents drp_estados As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Read as a semicolon-separated list of "report,state" pairs. For example, "3,10;4,12" with
    ''' target state 10 selects only report 3.
    ''' </summary>
    Protected WithEvents hdd_reportes As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' An empty value stores motive 0. Otherwise the value is converted with CInt, so a non-numeric
    ''' value throws before the state change.
    ''' </summary>
    Protected WithEvents hdd_motivoSeleccionado As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txt_trm As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The visibility of this row decides whether the exchange rate typed in txt_trm is read at
    ''' all.
    ''' </summary>
    Protected WithEvents tr_trm As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txt_notas As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chk_comentario As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_adjuntar As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_visita As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk_alquiler As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Its date becomes the remission date only for the document-type combinations tested at the
    ''' start of s_cambiarDeEstado.
    ''' </summary>
    Protected WithEvents fec_remision As Global.samm_controles.controles_general_fechaAvanzada
    ''' <summary>
    ''' Holds comma-separated addresses that become rows of the e-mail table.
    ''' </summary>
    Protected WithEvents txt_correosAlternativos As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Report choices. Each selected item is turned into a report path by f_str_pathReporte.
    ''' </summary>
    Protected WithEvents cbl_impresion As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents cbl_adjuntos As Global.System.Web.UI.WebControls.CheckBoxList
    ''' <summary>
    ''' In this list and the other attachment lists, an item whose Value contains f_str_sitioWeb()
    ''' is resolved from the archivos/temp folder. Other items are resolved from their own location.
    ''' </summary>
    Protected WithEvents cbl_adjuntosEquipo As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents cbl_adjuntosModelo As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents cbl_adjuntosFamilia As Global.System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents cbl_ItemsCotizacion As Global.System.Web.UI.WebControls.CheckBoxList
    ''' <summary>
    ''' Passed unchanged to the state-change call.
    ''' </summary>
    Protected WithEvents txt_respondera As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Shows the resource text when the change is aborted by the exchange-rate check or a
    ''' cancellation check.
    ''' </summary>
    Protected WithEvents lbl_mensaje As Global.System.Web.UI.WebControls.Label
#End Region

#Region "Propiedades"
    'Define la instancia de una liquidación

#End Region

#Region "Funciones"
    ''' <summary>
    ''' Con esta funcion se pueden agregar imagenes que tengan nombre a los archivos
    ''' </summary>
    ''' <param name="P_file">Descripcion: El archivo en binario que se va a guardar.</param>
    ''' <param name="P_tabla">Descripción: La tabla de donde proviene</param>
    ''' <param name="P_int_id">Descripcion: Id de la imagen</param>
    ''' <param name="p_str_fileName">Descripcion: Nombre de la imagen</param>
    ''' <param name="p_int_eid">Descripcion: EID de la empresa</param>
    ''' <param name="p_int_uid">Descripcion: UID del usuario</param>
    ''' <returns>Retorna true si se pudo guardar, false si hubo un error</returns>
    Public Function s_agregarArchivo(ByVal P_file() As Byte, ByVal P_tabla As String, ByVal p_int_id As Integer, ByVal p_str_fileName As String, ByVal p_int_eid As Integer, ByVal p_int_uid As Integer) As String
        ' The return value is the string produced by f_strInsertar, passed through unchanged.
        Dim P_bol_estado As String = ""

        ' The record is built for the company id passed in, while the insert itself uses
        ' f_str_empresaActual.
        Dim objArchivo As New gen_archivo(p_int_eid)
        Dim t_archivos As DataTable = gen_archivo.f_dttgen_archivos("", "", "", f_str_empresaActual)
        With objArchivo
            .a_str_archivo = p_str_fileName
            ' The record gets an empty code and no link and is not marked as principal. The file
            ' name doubles as its description.
            .a_str_archivo_codigo = ""
            .a_str_tabla = P_tabla
            .a_int_idObjeto = p_int_id
            .a_str_descripcion = p_str_fileName
            .a_str_archivoBinario = P_file
            .a_bol_esPrincipal = False
            .a_str_link = ""
        End With
        ' Inserts using the current license and company, with Nothing as the last argument.
        P_bol_estado = objArchivo.f_strInsertar(f_str_licencia(True), f_str_empresaActual, Nothing)

        'Retornar
        Return P_bol_estado
    End Function
#End Region

#Region "Procedimientos"


    ''' <summary>
    ''' Cambia el estado del documento
    ''' </summary>
    Private Sub s_cambiarDeEstado()
        ' These two flags are set only for document type 2, from the visit and rental checkboxes.
        ' They trigger the follow-up calls made after the state change succeeds.
        Dim if_vis_alq As Boolean = False
        Dim bol_hayAlq As Boolean = False
        Dim bol_perteneceAlq, bol_tienePermisoAjuntarArchivo As Boolean
        Dim dttEquiposVisita As DataTable = Nothing
        ' A Date set to Nothing holds Date.MinValue. It stays that way unless one of the branches
        ' below takes the picker's date, and it is passed to the state-change call either way.
        Dim fecRemision As Date = Nothing
        'Creamos un objeto de la clase seguridad
        Dim obj_seguridad As New samm_logica.Seguridad

        'Se deben ocultar los controles que el usuario no tenga permisos
        obj_seguridad.s_setPermisos(f_str_rolActual())

        ' The page name comes from the raw URL: drop the query, take the last path segment, then
        ' cut at ".aspx". For example, "/app/doc/documento.aspx?id=5" gives "documento". The same
        ' expression recurs below for the file table and the attachment folder.
        bol_tienePermisoAjuntarArchivo = obj_seguridad.f_bol_tienePermisoArchivosDeBarraHerramientas(f_str_rolActual(), Split(Request.RawUrl.Split("?")(0).Split("/")(Request.RawUrl.Split("?")(0).Split("/").Length - 1), ".aspx")(0), "adjuntarArchivo")

        'Se obtiene el documento
        Dim str_mensaje As String = ""
        'Capturar el estado del documento
        a_int_idEstado = Me.drp_estados.SelectedValue
        ' Loads the document identified by a_int_idRegistro. Every later check and the
        ' state-change call work on this instance.
        Dim obj_documento As New doc_documento(a_int_idRegistro, f_int_usuarioActual())
        Dim ObjdocumentoAux As New doc_documento(obj_documento.a_int_id_documento, f_int_usuarioActual)
        'Recuperar la intancia del estado destino
        Dim obj_estadoDestino As New doc_estadoTipoDocumento(a_int_idEstado, -1)
        'Tabla de emails
        Dim t_emails As DataTable = New DataTable
        Dim dc_email As System.Data.DataColumn = New DataColumn
        'arreglo con los reportes para imprimir
        Dim arrRutasReportes As New ArrayList
        'arreglo con las rutas de los archivos adjuntos
        Dim arrRutasArchivosAdjuntos As New ArrayList
        'Variable auxiliar para contar la cantidad de adjuntos que exiten en la carpeta temporal
        Dim int_cantAdjuntosExistentesTemp As Integer = 0

        Dim int_alquiler As Integer = 0

        ' int_alquiler starts at 0 and is given to this check. The same variable is later passed
        ' to the return of elements.
        bol_perteneceAlq = samm_logica.doc_Alquiler.f_bol_perteneceAUnAlquiler(a_int_idRegistro, int_alquiler)
        'Si la actividad es de tipo visita
        If (obj_documento.a_int_id_tipodocumento() = 2) Then
            if_vis_alq = chk_visita.Checked 'Se desasocia el documento del alquiler
            bol_hayAlq = chk_alquiler.Checked
        End If
        '18-   Chequeando si el documento esta asociado a un alquiler
        If (obj_documento.a_int_id_tipodocumento() = 6 Or obj_documento.a_int_id_tipodocumento() = 5 Or obj_documento.a_int_id_tipodocumento() = 7) And bol_perteneceAlq Then
            'Si el documento tiene documentos en el alquiler o es de tipo 7 o 5, la fecha de remisión se toma en cuenta
            dttEquiposVisita = samm_logica.doc_Alquiler.f_dtt_docsEnAlquiler(obj_documento.a_int_id, f_str_empresaActual())
            ' Inside the rental branch, types 5 and 7 always take the remission date. Type 6 takes
            ' it only when the rental has documents.
            If dttEquiposVisita.Rows.Count > 0 Or obj_documento.a_int_id_tipodocumento() = 7 Or obj_documento.a_int_id_tipodocumento() = 5 Then
                fecRemision = fec_remision.FechaSeleccionada
            End If
        ElseIf New doc_documento(obj_documento.a_int_id_documento, -1).a_int_id_tipodocumento() = 6 And New doc_documento(New doc_documento(obj_documento.a_int_id_documento, -1).a_int_id_documento, -1).a_int_id_tipodocumento() = 9 Then
            fecRemision = fec_remision.FechaSeleccionada
        ElseIf obj_documento.a_int_id_tipodocumento() = 5 And bol_perteneceAlq Then
            'Si la actividad es de tipo nota de credito asociado a un alquiler
            fecRemision = fec_remision.FechaSeleccionada
        End If

        ' A single string column named "email" holds the extra recipients.
        dc_email.ColumnName = "email"
        dc_email.DataType = System.Type.GetType("System.String")
        t_emails.Columns.Add(dc_email)

        'Agregar los correos alternativos al documento
        '****************************************************
        Dim tempArray() As String
        Dim tempString As String
        ' VB's And does not short-circuit, so s_estaContenido runs even when the text is empty.
        ' Both conditions must be true for any address to be added.
        If txt_correosAlternativos.Text <> "" And s_estaContenido() Then
            'Cargar los correos de los txt que son textmultiline
            tempArray = txt_correosAlternativos.Text.Split(",")
            For Each tempString In tempArray
                Dim dwr_email As DataRow = t_emails.NewRow()
                dwr_email("email") = tempString.Trim()
                t_emails.Rows.Add(dwr_email)
            Next
        End If
        '****************************************************

        'Capturar nueva trm
        If (tr_trm.Visible And obj_estadoDestino.a_str_estadoTipoDocumento_codigo = "CER") Then
            ' An empty rate aborts before anything is saved.
            If (txt_trm.Text = "") Then
                lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "seleccionetrm")
                Exit Sub
            Else
                ' Both branches act only when the target state affects inventory. The
                ' a_bol_editaMoneda branch also writes the rate into the document's currency
                ' record before saving the document. The text is converted to Double implicitly,
                ' so non-numeric input throws.
                If (Me.a_bol_editaMoneda) Then
                    If obj_estadoDestino.a_bol_afectaInventario Then
                        obj_documento.a_dbl_trm = txt_trm.Text
                        Dim ObjMonedaAAlaquilar As New gen_moneda(obj_documento.a_int_id_moneda, f_int_usuarioActual)
                        ObjMonedaAAlaquilar.a_dbl_cambio = obj_documento.a_dbl_trm
                        ObjMonedaAAlaquilar.f_strActualizar(Nothing)
                        obj_documento.f_strActualizar(Nothing)
                    End If
                Else
                    If obj_estadoDestino.a_bol_afectaInventario Then
                        obj_documento.a_dbl_trm = txt_trm.Text
                        obj_documento.f_strActualizar(Nothing)
                    End If
                End If
            End If
        End If
        ' Cancellation is blocked when f_bln_puedeCancelar rejects the document. For type 9, it is
        ' also blocked when the query below finds detail rows.
        If obj_estadoDestino.a_str_estadoTipoDocumento_codigo = "CAN" Then
            If Not (samm_logica.Documento.f_bln_puedeCancelar(obj_documento)) Then
                lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "cancelarDocumentoHijos")
                Exit Sub
            Else
                If obj_documento.a_int_id_tipodocumento = 9 Then
                    ' Counts active rental details of this document with code RES whose catalog
                    ' belongs to an active subtype of catalog type 1. The document id is
                    ' concatenated into the filter.
                    Dim dttEquipos As DataTable = equ_detalleAlquiler.f_dttequ_detalleAlquileres("active=1 and [id_documento.alquiler]=" & obj_documento.a_int_id & " and detallealquiler_codigo = 'RES' and id_catalogo in ( " & _
                                                                                                " select id from cat_catalogo where active = 1 and id_subtipoCatalogo in (select id from cat_subtipoCatalogo where active = 1 and id_tipoCatalogo  = 1))", "", "", f_str_empresaActual)
                    If dttEquipos.Rows.Count > 0 Then
                        lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "cancelarAlqEquiposReservados")
                        Exit Sub
                    End If
                End If
            End If
        End If

        'Guardar motivo del documento
        If hdd_motivoSeleccionado.Value <> "" Then
            ' Stored on the document object, which the state-change call receives.
            obj_documento.a_int_id_motivoestado = CInt(hdd_motivoSeleccionado.Value)
        Else
            obj_documento.a_int_id_motivoestado = 0
        End If
        'Se valida si el usuario tiene permiso para adjuntar archivos
        If bol_tienePermisoAjuntarArchivo Then
            Dim cont As Integer
            Dim str_Archivos() As String
            Dim str_archivoBase As String
            Dim int_tipodocumento As Integer
            Dim int_iddocumento As Integer
            Dim dttTipoDocumento As DataTable
            Dim str_tabla As String
            Dim dttEnvioCorreo As DataTable
            Dim dwrCorreo As DataRow
            Dim int_notificar As Integer
            Dim str_ruta As String
            Dim str_rutaTemp As String
            Dim vstrArchivo As String
            Dim vbytBinario As Byte()
            Dim str_valuesTemp As String
            Dim str_Estado As String
            hdd_reportes.Value = ""
            'Se recorren los controles de verificación para tomar en cuenta cuales se han seleccionado para notificación

            For Each Item As ListItem In cbl_impresion.Items
                'Si el elemento está seleccionado
                If Item.Selected = True Then
                    'Agregar el número de conjuto de información actual
                    If hdd_reportes.Value <> "" Then

                        'Recorrer cada uno de los conjuntos de informacion de los reportes para el documento
                        'Define si se debe agregar el reporte a la lista o no
                        For Each strAux As String In hdd_reportes.Value.Split(";")
                            If a_int_idEstado = strAux.Split(",")(1) Then
                                If strAux.Split(",")(0) = Item.Value Then
                                    Item.Value = strAux.Split(",")(0)
                                    int_cantAdjuntosExistentesTemp += 1
                                End If
                            End If
                        Next
                    End If
                    ' The report path for this selected item is appended. The path list grows by
                    ' one for each selected item.
                    arrRutasReportes.Add(f_str_pathReporte(obj_documento, Item.Value))

                    str_Estado = obj_estadoDestino.a_str_estadoTipoDocumento_codigo
                    str_Archivos = arrRutasReportes(0).split("\")

                    '*****************************************************************************************
                    'Envio de correo..
                    cont = 0
                    ' The values below are recomputed for each selected report item.
                    int_tipodocumento = obj_documento.a_int_id_tipodocumento()
                    int_iddocumento = obj_documento.a_int_id
                    str_tabla = ""

                    ' The table code is taken from the last returned row. It stays empty when no
                    ' type matches.
                    dttTipoDocumento = doc_tipoDocumento.f_dttdoc_tipoDocumentos("id=" & int_tipodocumento, "", "tipoDocumento_codigo", f_str_empresaActual)

                    If dttTipoDocumento.Rows.Count > 0 Then
                        str_tabla = dttTipoDocumento.Rows(dttTipoDocumento.Rows.Count - 1).Item("tipoDocumento_codigo")
                    End If

                    ' Finds mail configurations with envioCorreo_codigo LIKE '4_%' (in SQL, '_'
                    ' matches any single character) and a positive estrategia. Their state must be
                    ' a destination allowed from the document's current state, for the same
                    ' subtype. Only the last returned row is used.
                    dttEnvioCorreo = gen_envioCorreo.f_dttgen_envioCorreos("   envioCorreo_codigo like  '4_%' and estrategia > 0 and id_estadotipodocumento>0 and id_estadotipodocumento in (select id_estadotipodocumento_destino from doc_estadotipodocumento_subtipodocumento where active=1 and id_estadotipodocumento in (" & obj_documento.a_int_id_estadoTipoDocumento & ")) and id_subTipoDocumento=" & obj_documento.a_int_id_subtipoDocumento, "", "", f_str_empresaActual("gen_envioCorreo"))
                    If dttEnvioCorreo.Rows.Count > 0 Then
                        dwrCorreo = dttEnvioCorreo.Rows(dttEnvioCorreo.Rows.Count - 1)
                        ' Files are handled only when this row's adjuntarArchivo value is greater
                        ' than zero.
                        int_notificar = dwrCorreo.Item("adjuntarArchivo")
                        If int_notificar > 0 Then
                            Dim str_ajuntarArchivoDocumento As String = samm_logica.Aplicacion.f_str_parametroGeneral(samm_logica.enu_config.MostrarArchivosDocumento.ToString, "general", f_str_empresaActual("gen_config"))
                            If str_ajuntarArchivoDocumento = "0" Then
                                If arrRutasReportes.Count > 0 Then
                                    For Each str_archivo_old As String In arrRutasReportes
                                        ' cont indexes the list in step with the For Each and is
                                        ' reset to 0 for each selected item. So each pass walks
                                        ' every path collected so far: with two selected reports,
                                        ' the first pass handles path 1 and the second handles
                                        ' paths 1 and 2.
                                        str_archivoBase = arrRutasReportes(cont)
                                        vstrArchivo = arrRutasReportes(cont).split("\")(arrRutasReportes(cont).split("\").length - 1)
                                        str_rutaTemp = Server.MapPath("../../archivos/temp/")
                                        str_ruta = Server.MapPath("../../archivos/" & str_tabla & "/" & int_iddocumento)
                                        Dim strDestino As String = str_ruta + "/" + vstrArchivo
                                        Dim strDestinoTemp As String = str_rutaTemp + str_tabla + "/" + vstrArchivo
                                        ' When the folder exists, a copy is made only if the file
                                        ' is absent from temp/<tabla> and from the destination.
                                        ' When the folder is missing, it is created and the file
                                        ' copied. File.Copy without overwrite throws if the
                                        ' destination already exists.
                                        If IO.Directory.Exists(str_ruta) Then
                                            If Not (IO.File.Exists(strDestinoTemp)) Then
                                                If Not IO.File.Exists(strDestino) Then
                                                    IO.File.Copy(str_archivoBase, strDestino)

                                                End If
                                            End If
                                        Else
                                            My.Computer.FileSystem.CreateDirectory(str_ruta)

                                            IO.File.Copy(str_archivoBase, str_ruta + "/" + vstrArchivo)

                                        End If
                                        cont = cont + 1
                                    Next
                                End If
                            Else
                                For Each str_archivotempOLD As String In arrRutasReportes
                                    str_archivoBase = arrRutasReportes(cont)
                                    vstrArchivo = arrRutasReportes(cont).split("\")(arrRutasReportes(cont).split("\").length - 1)
                                    str_rutaTemp = Server.MapPath("../../archivos/temp/")
                                    Dim vstrRutaArchivoTempoOld As String = str_rutaTemp + "/" + vstrArchivo
                                    If IO.File.Exists(vstrRutaArchivoTempoOld) Then
                                        'Class File hace referencia a la clase que tiene métodos estaticos para leer y manipular archivos 
                                        vbytBinario = IO.File.ReadAllBytes(str_rutaTemp + vstrArchivo)
                                        ' The bytes are stored only when s_validarDuplicados
                                        ' returns an empty string and chk_adjuntar is checked.
                                        str_valuesTemp = s_validarDuplicados(vstrArchivo, int_iddocumento, str_tabla)


                                        If str_valuesTemp = "" Then
                                            If chk_adjuntar.Checked Then
                                                s_agregarArchivo(vbytBinario, str_tabla, int_iddocumento, vstrArchivo, CInt(f_str_empresaActual()), f_int_usuarioActual())

                                            End If
                                        End If


                                    End If

                                    cont = cont + 1
                                Next
                            End If
                        End If
                    End If

                End If
            Next
            'Opciones de barra para adjuntar archivos del documento
            If cbl_adjuntos.Items().Count <> 0 Then
                ' Only the first item's Value is tested for the site path. When it matches, the
                ' document's files for this page are loaded and passed to
                ' s_validarArchivosEnTemporal.
                If (cbl_adjuntos.Items(0).Value.IndexOf(f_str_sitioWeb()) <> -1) Then

                    Dim dttArchivosTemp As DataTable = f_dtt_archivosXTabla(Split(Request.RawUrl.Split("?")(0).Split("/")(Request.RawUrl.Split("?")(0).Split("/").Length - 1), ".aspx")(0), a_int_idRegistro)
                    s_validarArchivosEnTemporal(dttArchivosTemp)
                End If
            End If

            'Agregando los archivos seleccionados de items de cotizacion y cargos fijos del contrato
            For Each li_Adjunto As ListItem In cbl_ItemsCotizacion.Items
                If li_Adjunto.Selected = True Then
                    ' When the text has no hyphen, IndexOf returns -1 and Substring(0) keeps the
                    ' whole text.
                    If (li_Adjunto.Value.IndexOf(f_str_sitioWeb()) <> -1) Then
                        ' The file name is the text after the first hyphen, e.g. "12-oferta-v2.pdf"
                        ' gives "oferta-v2.pdf".
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath("../../archivos/temp/") & li_Adjunto.Text.Substring(li_Adjunto.Text.IndexOf("-") + 1))
                    Else
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath(li_Adjunto.Value))
                    End If
                End If
            Next

            'Agregando los archivos seleccionados de archivos adjuntos del documento
            For Each li_Adjunto As ListItem In cbl_adjuntos.Items
                If li_Adjunto.Selected = True Then
                    If (li_Adjunto.Value.IndexOf(f_str_sitioWeb()) <> -1) Then
                        ' The file name is the text between the first ">" and the next "<". For
                        ' example, "<a href='x'>plano.pdf</a>" gives "plano.pdf". Text without ">"
                        ' throws.
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath("../../archivos/temp/") & li_Adjunto.Text.Split(">")(1).Split("<")(0))
                    Else
                        ' Other document attachments live under archivos/<page name>/<record id>.
                        ' The id segment is left out when a_int_idRegistro is zero or less.
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath("../../archivos/" & Split(Request.RawUrl.Split("?")(0).Split("/")(Request.RawUrl.Split("?")(0).Split("/").Length - 1), ".aspx")(0) & IIf(a_int_idRegistro > 0, "/" & a_int_idRegistro, "") & "/" & li_Adjunto.Text.Split(">")(1).Split("<")(0)))
                    End If
                End If
            Next

            'Agregando los archivos seleccionados de archivos adjuntos de equipos
            For Each li_Adjunto As ListItem In cbl_adjuntosEquipo.Items
                ' Equipment attachments follow the same rule as document attachments, except that
                ' a non-temp item's Value is mapped directly as a path.
                If li_Adjunto.Selected = True Then
                    If (li_Adjunto.Value.IndexOf(f_str_sitioWeb()) <> -1) Then
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath("../../archivos/temp/") & li_Adjunto.Text.Split(">")(1).Split("<")(0))
                    Else
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath(li_Adjunto.Value))
                    End If
                End If
            Next

            'Agregando los archivos seleccionados de archivos adjuntos de modelos
            For Each li_Adjunto As ListItem In cbl_adjuntosModelo.Items
                If li_Adjunto.Selected = True Then
                    If (li_Adjunto.Value.IndexOf(f_str_sitioWeb()) <> -1) Then
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath("../../archivos/temp/") & li_Adjunto.Text.Split(">")(1).Split("<")(0))
                    Else
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath(li_Adjunto.Value))
                    End If
                End If
            Next

            'Agregando los archivos seleccionados de archivos adjuntos de familias
            For Each li_Adjunto As ListItem In cbl_adjuntosFamilia.Items
                If li_Adjunto.Selected = True Then
                    If (li_Adjunto.Value.IndexOf(f_str_sitioWeb()) <> -1) Then
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath("../../archivos/temp/") & li_Adjunto.Text.Split(">")(1).Split("<")(0))
                    Else
                        arrRutasArchivosAdjuntos.Add(HttpContext.Current.Server.MapPath(li_Adjunto.Value))
                    End If
                End If
            Next

        Else
            ' Each pair whose second field equals the target state adds the report named in its
            ' first field. For example, "3,10;4,12" with state 10 adds only report 3. An entry
            ' without a comma throws.
            If hdd_reportes.Value <> "" Then

                'Recorrer cada uno de los conjuntos de informacion de los reportes para el documento
                For Each strAux As String In hdd_reportes.Value.Split(";")
                    If a_int_idEstado = strAux.Split(",")(1) Then
                        arrRutasReportes.Add(f_str_pathReporte(obj_documento, strAux.Split(",")(0)))
                    End If

                Next
            End If
        End If

        ' Every collected input goes into one call. An empty returned string is treated as success
        ' by the checks below.
        str_mensaje = New samm_logica.Documento().f_str_cambiarEstadoDocumentoAPI(obj_documento, a_int_idEstado, f_str_empresaActual("doc_documento"), f_str_licencia(True), f_int_usuarioActual(), f_str_empresaActual("gen_config"), f_str_empresaActual("doc_estadoTipoDocumento"), chk_comentario.Checked, txt_notas.Text, fecRemision, True, t_emails, arrRutasReportes.ToArray(GetType(String)), arrRutasArchivosAdjuntos.ToArray(GetType(String)), True, txt_respondera.Text, HttpContext.Current.Session.SessionID, True)
        ' The visit is unlinked from contracts only after a successful change of a type 2 document
        ' with the visit box checked.
        If str_mensaje = "" And if_vis_alq Then
            If obj_documento.a_int_id_tipodocumento = 2 Then
                str_mensaje = (samm_logica.Contrato.f_str_desasociarOTVisitas(obj_documento.a_int_id, f_str_empresaActual, f_int_usuarioActual))
            End If
        End If
        ' The ElseIf is tested whenever this condition is false, that is, when bol_hayAlq is off
        ' or a message already exists, and it does not re-check str_mensaje.
        If str_mensaje = "" And bol_hayAlq Then
            ' This test uses the member a_int_alquiler, not the local int_alquiler filled by the
            ' rental check.
            If (obj_documento.a_int_id_tipodocumento() = 2 And a_int_alquiler > 0) Then
                str_mensaje = (samm_logica.doc_Alquiler.f_str_eliminarEquipoReservado(New doc_documento_ot(obj_documento.a_int_id, -1).a_int_id_equipo, a_int_alquiler, False, f_str_empresaActual, f_int_usuarioActual, f_str_licencia(True)))
            End If
        ElseIf obj_documento.a_int_id_tipodocumento = 4 And a_int_alquiler > 0 And New doc_estadoTipoDocumento(obj_documento.a_int_id_estadoTipoDocumento, -1).a_str_estadoTipoDocumento_codigo = "CAN" Then
            str_mensaje = t_obj_liq.f_str_cancelarLiquidacion(obj_documento.a_int_id, f_int_usuarioActual, f_str_empresaActual)
        End If


        'Si es nota credito y el estado destino afecta inventario y no es cancelado, se devuelven los equipos
        If String.IsNullOrEmpty(str_mensaje) And obj_documento.a_int_id_tipodocumento = 5 And obj_estadoDestino.a_bol_afectaInventario And Not (obj_estadoDestino.a_str_estadoTipoDocumento_codigo = "CAN") Then
            ' Elements are returned only for documents that belong to a rental.
            If bol_perteneceAlq Then
                ' The return implementation is obtained from the samcore factory.
                Dim ifc_devolucion As IDevolucion = samcore.FabricaDevolucion.f_obj_obtenerDevolucion
                ' An unset date (Date.MinValue) or 1/1/1900 is replaced by the current time before
                ' the return is recorded.
                If fecRemision = Nothing Or fecRemision = #1/1/1900# Then
                    fecRemision = Now()
                End If
                str_mensaje = ifc_devolucion.f_str_devolverElementos(obj_documento.a_int_id, int_alquiler, fecRemision, f_int_usuarioActual, f_str_empresaActual, f_str_licencia(True))
            End If
        End If
        ' Runs on every path that reaches the end, with an empty or filled message, so success and
        ' error handling both pass through here.
        s_manejoDeMensajes(str_mensaje, obj_documento)
    End Sub
#End Region
End Class
