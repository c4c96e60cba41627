Imports System.Configuration
Imports System.Net.Configuration
Imports System.Net.Mail

''' <summary>Document rules: states, cancellation and the state change itself.</summary>
Public Class Documento

    ''' <summary>The id of the active state with that code (ABI, APR, CER, CAN ...) of the document type for the company, or 0.</summary>
    Public Shared Function f_int_estadoDocumento(ByVal p_str_codigo As String, ByVal p_int_idTipo As Integer, ByVal p_str_empresa As String) As Integer
        Dim l_dtt As DataTable = conexion.f_dtt_consultar("select id from doc_estadoTipoDocumento where active=1 and estadoTipoDocumento_codigo=@p0 and id_tipoDocumento=@p1 and " & conexion.f_str_condicionEmpresa(2) & " order by id", p_str_codigo, p_int_idTipo, p_str_empresa)
        Return If(l_dtt.Rows.Count = 0, 0, CInt(l_dtt.Rows(0)(0)))
    End Function

    ''' <summary>True when no active child document of it is in a state other than CAN.</summary>
    Public Shared Function f_bln_puedeCancelar(ByVal p_doc As doc_documento) As Boolean
        Return CInt(conexion.f_dtt_consultar("select count(*) from doc_documento d left join doc_estadoTipoDocumento e on e.id=d.id_estadoTipoDocumento where d.active=1 and d.id_documento=@p0 and ifnull(e.estadoTipoDocumento_codigo,'')<>'CAN'", p_doc.a_int_id).Rows(0)(0)) = 0
    End Function

    ''' <summary>True when the document has an active parent not yet in state CAN.</summary>
    Public Shared Function f_bol_puedeCancelarPadre(ByVal p_int_idDoc As Integer) As Boolean
        Return CInt(conexion.f_dtt_consultar("select count(*) from doc_documento h join doc_documento p on p.id=h.id_documento left join doc_estadoTipoDocumento e on e.id=p.id_estadoTipoDocumento where h.id=@p0 and p.active=1 and ifnull(e.estadoTipoDocumento_codigo,'')<>'CAN'", p_int_idDoc).Rows(0)(0)) > 0
    End Function

    ''' <summary>
    ''' Moves the document to the state. Returns "" when done (p_doc then holds the new state), or,
    ''' with nothing changed: "motivoObligatorio", "observacionObligatorio", "@" / "#" (an inventory
    ''' item with no warehouse, output / other type), "noPermiteSalidasRojo" (an output would leave a
    ''' warehouse's stock below zero), "errorCambiarEstado/..." (no such state for the type, or the
    ''' save failed). The change: the state is saved, the inventory items' quantities leave (output
    ''' type) or enter their warehouse when the state affects inventory, a history row is written
    ''' (notes only when p_bol_guardarComentario), and a mail goes to the "email" column's addresses
    ''' with the reports and attachments that exist ("errorEnviarCorreo/..." when it fails). An entry
    ''' (type 5) moved to an inventory state whose parent is neither CER nor CAN then answers
    ''' "&lt;id&gt;,&lt;parent id&gt;|&lt;id&gt;". The licence, remission date, session and
    ''' p_bol_opcion1..3 are passed by the callers and not read.
    ''' </summary>
    Public Function f_str_cambiarEstadoDocumentoAPI(ByVal p_doc As doc_documento, ByVal p_int_idEstado As Integer, ByVal p_str_empresaDoc As String, ByVal p_str_licencia As String, ByVal p_int_idUsuario As Integer, ByVal p_str_empresaConfig As String, ByVal p_str_empresaEstado As String, ByVal p_bol_guardarComentario As Boolean, ByVal p_str_notas As String, ByVal p_dat_fechaRemision As Date, ByVal p_bol_opcion1 As Boolean, ByVal p_dtt_emails As DataTable, ByVal p_str_reportes As String(), ByVal p_str_adjuntos As String(), ByVal p_bol_opcion2 As Boolean, ByVal p_str_responderA As String, ByVal p_str_sesion As String, ByVal p_bol_opcion3 As Boolean) As String
        Dim l_dtt_estado As DataTable = conexion.f_dtt_consultar("select e.estadoTipoDocumento, ifnull(e.afectaInventario,0) as afectaInventario, ifnull(e.motivoObligatorio,0) as motivoObligatorio, ifnull(e.observacionesObligatorio,0) as observacionesObligatorio, ifnull(t.esSalida,0) as esSalida from doc_estadoTipoDocumento e join doc_tipoDocumento t on t.id=e.id_tipoDocumento where e.id=@p0 and e.id_tipoDocumento=@p1", p_int_idEstado, p_doc.a_int_id_tipodocumento)
        If l_dtt_estado.Rows.Count = 0 Then Return "errorCambiarEstado/" & p_int_idEstado
        Dim l_dtr_estado As DataRow = l_dtt_estado.Rows(0)
        If CBool(l_dtr_estado("motivoObligatorio")) And p_doc.a_int_id_motivoestado = 0 Then Return "motivoObligatorio"
        If CBool(l_dtr_estado("observacionesObligatorio")) And Trim(p_str_notas) = "" Then Return "observacionObligatorio"

        ' Stock: one row per catalogue item and warehouse of the active items whose catalogue type affects inventory.
        Dim l_bol_salida As Boolean = CBool(l_dtr_estado("esSalida"))
        Dim l_dtt_items As New DataTable
        If CBool(l_dtr_estado("afectaInventario")) Then
            l_dtt_items = conexion.f_dtt_consultar("select i.id_catalogo, ifnull(i.id_bodega,0) as id_bodega, cast(ifnull(sum(i.cantidadPlaneado),0) as real) as cantidad, cast(ifnull((select sum(b.existencia) from cat_catalogo_bodega b where b.active=1 and b.id_catalogo=i.id_catalogo and b.id_bodega=i.id_bodega),0) as real) as existencia from doc_itemDocumento i join cat_catalogo c on c.id=i.id_catalogo join cat_tipoCatalogo t on t.id=c.id_tipoCatalogo where i.active=1 and t.afectaInventario=1 and i.id_documento=@p0 group by i.id_catalogo, ifnull(i.id_bodega,0)", p_doc.a_int_id)
            If l_dtt_items.Select("id_bodega=0").Length > 0 Then Return IIf(l_bol_salida, "@", "#")
            If l_bol_salida And l_dtt_items.Select("existencia<cantidad").Length > 0 Then Return "noPermiteSalidasRojo"
        End If

        Dim l_int_estadoAnterior As Integer = p_doc.a_int_id_estadoTipoDocumento
        p_doc.a_int_id_estadoTipoDocumento = p_int_idEstado
        Dim l_str_error As String = p_doc.f_strActualizar(Nothing)
        If l_str_error <> "" Then
            p_doc.a_int_id_estadoTipoDocumento = l_int_estadoAnterior
            Return "errorCambiarEstado/" & l_str_error
        End If
        For Each l_dtr As DataRow In l_dtt_items.Rows
            Dim l_obj_valores() As Object = {IIf(l_bol_salida, -1, 1) * l_dtr("cantidad"), l_dtr("id_catalogo"), l_dtr("id_bodega"), p_doc.a_int_id}
            If conexion.f_int_ejecutar("update cat_catalogo_bodega set existencia=ifnull(existencia,0)+@p0, disponible=ifnull(disponible,0)+@p0 where active=1 and id_catalogo=@p1 and id_bodega=@p2", l_obj_valores) = 0 Then
                conexion.f_int_ejecutar("insert into cat_catalogo_bodega (eid, id_catalogo, id_bodega, existencia, disponible, reservado, enOrdenes) select eid, @p1, @p2, @p0, @p0, 0, 0 from doc_documento where id=@p3", l_obj_valores)
            End If
        Next
        conexion.f_int_ejecutar("insert into doc_documento_estadoTipoDocumento (eid, id_documento, id_estadoTipoDocumento, id_usuario, fecha, id_motivoestado, notas) select eid, id, @p1, @p2, @p3, @p4, @p5 from doc_documento where id=@p0", p_doc.a_int_id, p_int_idEstado, p_int_idUsuario, Now, p_doc.a_int_id_motivoestado, IIf(p_bol_guardarComentario, p_str_notas, ""))

        If p_dtt_emails IsNot Nothing AndAlso p_dtt_emails.Rows.Count > 0 Then
            Try
                Using l_msg As New MailMessage(), l_smtp As New SmtpClient()
                    Dim l_smt As SmtpSection = ConfigurationManager.GetSection("system.net/mailSettings/smtp")
                    l_msg.From = New MailAddress(If(l_smt IsNot Nothing AndAlso l_smt.From <> "", l_smt.From, "notificaciones@localhost"))
                    If l_smt IsNot Nothing AndAlso l_smt.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                        ' Mono's SmtpClient takes the host and sender from mailSettings, not the pickup
                        ' folder; a relative folder is taken from the application's root.
                        l_smtp.DeliveryMethod = l_smt.DeliveryMethod
                        l_smtp.PickupDirectoryLocation = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, l_smt.SpecifiedPickupDirectory.PickupDirectoryLocation)
                    End If
                    For Each l_dtr As DataRow In p_dtt_emails.Rows
                        If l_dtr("email").ToString().Trim() <> "" Then l_msg.To.Add(l_dtr("email").ToString().Trim())
                    Next
                    For Each l_str As String In If(p_str_reportes, New String() {}).Concat(If(p_str_adjuntos, New String() {}))
                        If IO.File.Exists(l_str) Then l_msg.Attachments.Add(New Attachment(l_str))
                    Next
                    If p_str_responderA <> "" Then
                        ' Mono writes no Reply-To from ReplyToList: the header is set too.
                        l_msg.ReplyToList.Add(p_str_responderA)
                        l_msg.Headers("Reply-To") = p_str_responderA
                    End If
                    l_msg.Subject = conexion.f_dtt_consultar("select ifnull(prefijo,'')||'-'||ifnull(documento_numero,'') from doc_documento where id=@p0", p_doc.a_int_id).Rows(0)(0) & ": " & l_dtr_estado("estadoTipoDocumento")
                    l_msg.Body = p_str_notas
                    If l_msg.To.Count > 0 Then l_smtp.Send(l_msg)
                End Using
            Catch ex As Exception
                Return "errorEnviarCorreo/" & ex.Message
            End Try
        End If

        If p_doc.a_int_id_tipodocumento = 5 And CBool(l_dtr_estado("afectaInventario")) AndAlso CInt(conexion.f_dtt_consultar("select count(*) from doc_documento p left join doc_estadoTipoDocumento e on e.id=p.id_estadoTipoDocumento where p.active=1 and p.id=@p0 and ifnull(e.estadoTipoDocumento_codigo,'') not in ('CER','CAN')", p_doc.a_int_id_documento).Rows(0)(0)) > 0 Then
            Return p_doc.a_int_id & "," & p_doc.a_int_id_documento & "|" & p_doc.a_int_id
        End If
        Return ""
    End Function

    ''' <summary>The same state change as f_str_cambiarEstadoDocumentoAPI, notes kept, with no mail.</summary>
    Public Function f_str_cambiarEstadoDocumento(ByVal p_doc As doc_documento, ByVal p_int_idEstado As Integer, ByVal p_str_empresaDoc As String, ByVal p_str_licencia As String, ByVal p_int_idUsuario As Integer, ByVal p_str_empresaConfig As String, ByVal p_str_empresaEstado As String, ByVal p_str_notas As String) As String
        Return f_str_cambiarEstadoDocumentoAPI(p_doc, p_int_idEstado, p_str_empresaDoc, p_str_licencia, p_int_idUsuario, p_str_empresaConfig, p_str_empresaEstado, True, p_str_notas, Date.MinValue, True, Nothing, Nothing, Nothing, True, "", "", True)
    End Function

    ''' <summary>
    ''' After the user agreed to update the documents an answer listed (ACTUALIZAR): moves the
    ''' document's parent to its type's CER state, without mail, and returns that change's answer.
    ''' </summary>
    Public Function f_str_actualizarDocumentosDespuesDePreguntar(ByVal p_int_idDoc As Integer, ByVal p_str_licencia As String, ByVal p_str_empresaDoc As String, ByVal p_int_idUsuario As Integer, ByVal p_str_empresaConfig As String, ByVal p_str_empresaEstado As String, ByVal p_enu_accion As enu_actualizaDocumentosPadre) As String
        Dim l_doc_padre As New doc_documento(New doc_documento(p_int_idDoc, p_int_idUsuario).a_int_id_documento, p_int_idUsuario)
        Return f_str_cambiarEstadoDocumento(l_doc_padre, f_int_estadoDocumento("CER", l_doc_padre.a_int_id_tipodocumento, p_str_empresaEstado), p_str_empresaDoc, p_str_licencia, p_int_idUsuario, p_str_empresaConfig, p_str_empresaEstado, "")
    End Function

End Class
