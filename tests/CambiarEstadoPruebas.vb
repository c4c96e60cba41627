Imports System.IO

''' <summary>The jobs of the "cambiar estado" pop-up, through the document page as a browser uses it.</summary>
Public Class CambiarEstadoPruebas

    ''' <summary>Opens the pop-up on the document, chooses the state and accepts, with the other fields given.</summary>
    Private Shared Function f_sit_cambiar(ByVal p_int_doc As Integer, ByVal p_int_estado As Integer, ByVal ParamArray p_str_campos() As String) As Sitio
        ' A new Sitio is opened on each call, so every change runs in its own session on a freshly
        ' loaded page. Because f_str_enviar applies the pairs in order, a caller's own drp_estados
        ' pair would override the state chosen here.
        Dim l_sit As New Sitio(p_int_doc, "cambiarEstado")
        ' The state pair and the caller's pairs are flattened into one array because f_str_enviar
        ' reads it as alternating id and value. An odd count would make it index past the end.
        l_sit.f_str_enviar("bti_aceptar", {"drp_estados", CStr(p_int_estado)}.Concat(p_str_campos).ToArray())
        ' The Sitio is returned, not just its html, so a caller can read the response or post
        ' again in the same session.
        Return l_sit
    End Function

    Private Shared Function f_int_estado(ByVal p_int_doc As Integer) As Integer
        ' CInt is needed because f_obj_valor returns Object. The document id reaches the query as
        ' @p0.
        Return CInt(Sitio.f_obj_valor("select id_estadoTipoDocumento from doc_documento where id=@p0", p_int_doc))
    End Function

    ''' <summary>
    ''' Resolves from the test binary's folder into src, where the tests look for the mail pickup
    ''' folder and the saved document files.
    ''' </summary>
    Private Shared ReadOnly Property a_str_src As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../src/")

    ''' <summary>The one mail of the pickup folder that went to that address.</summary>
    Private Shared Function f_str_correoA(ByVal p_str_direccion As String) As String
        ' Single throws when no mail, or more than one, contains the address. Each test therefore
        ' sends to an address no other mail in the folder uses. The match is a plain substring
        ' search over the whole file.
        Return Directory.GetFiles(Path.Combine(a_str_src, "App_Data/correo")).Select(Function(f) File.ReadAllText(f)).Single(Function(c) c.Contains(p_str_direccion))
    End Function

    <Fact>
    Public Sub AbrirMuestraEstadosMotivosCorreosYFormatos()
        Dim l_str As String = New Sitio(1, "cambiarEstado").a_str_html
        Assert.Contains(">Aprobado</option>", l_str)
        ' The reason option's value joins two numbers with an underscore, and the test pins that
        ' exact format.
        Assert.Contains("value=""3_8"">Cliente desiste<", l_str)
        Assert.Contains("ana@samm.test", l_str)
        Assert.Contains("carla@cliente1.test", l_str)
        ' An address with an apostrophe is escaped in the default addresses and in the recipient's click.
        Assert.Contains("diego.o\u0027neil@cliente1.test,", l_str)
        Assert.Contains("diego.o\u0027neil@cliente1.test&#39;)", l_str)
        Assert.Contains("Orden de trabajo", l_str)
        ' The trailing quote matches the end of an id or name attribute, so only a rendered
        ' control counts. Document 1 lacks the box and document 23 has it.
        Assert.DoesNotContain("_chb_cancelaPadre""", l_str)
        Assert.Contains("_chb_cancelaPadre""", New Sitio(23, "cambiarEstado").a_str_html)
        Assert.Contains("4000", New Sitio(3, "cambiarEstado").a_str_html)
        ' The third argument opens the page as user 2, for whom the print-format list must not
        ' render.
        Assert.DoesNotContain("_cbl_impresion""", New Sitio(1, "cambiarEstado", 2).a_str_html)
    End Sub

    <Fact>
    Public Sub CambiarConMotivoYNotasGuardaElHistorial()
        ' The ids are resolved by suffix through f_str_nombre, and "on" is replaced by the box's
        ' own value when it has one.
        Dim l_sit As Sitio = f_sit_cambiar(12, 12, "hdd_motivoSeleccionado", "1", "txt_notas", "Pedido repetido", "chk_comentario", "on")
        Assert.Equal(12, f_int_estado(12))
        ' The expected value is a Long because the assert compares boxed values, which must match
        ' in type as well.
        Assert.Equal(1L, Sitio.f_obj_valor("select id_motivoestado from doc_documento where id=12"))
        Assert.Equal("Pedido repetido", Sitio.f_obj_valor("select notas from doc_documento_estadoTipoDocumento where id_documento=12"))
    End Sub

    <Fact>
    Public Sub DocumentoEnUsoPorOtroNoCambia()
        ' Only the state is posted, so the in-use check must stop the change before anything is
        ' written: both the state and the holder stay as they were.
        Assert.Contains("en uso por otro usuario: Bruno Bodega", f_sit_cambiar(10, 6).a_str_html)
        Assert.Equal(5, f_int_estado(10))
        Assert.Equal(2L, Sitio.f_obj_valor("select id_usuario_enUso from doc_documento where id=10"))
    End Sub

    <Fact>
    Public Sub MismoEstadoSoloAvisa()
        ' The fourth argument replaces d in the url, so the page gets the composite parameter and
        ' the document id argument goes unused there.
        Dim l_sit As New Sitio(11, "cambiarEstado", 1, "11|1")
        Assert.Contains("ya está en ese estado", l_sit.f_str_enviar("bti_aceptar", "drp_estados", "1"))
        ' A zero count proves that choosing the current state writes no history row.
        Assert.Equal(0L, Sitio.f_obj_valor("select count(*) from doc_documento_estadoTipoDocumento where id_documento=11"))
    End Sub

    <Fact>
    Public Sub CancelarTambienElPadre()
        ' With the box checked, document 25 moves as well, and its expected state differs from the
        ' child's.
        f_sit_cambiar(26, 8, "chb_cancelaPadre", "on")
        Assert.Equal(8, f_int_estado(26))
        Assert.Equal(4, f_int_estado(25))
    End Sub

    <Fact>
    Public Sub CancelarRechazadoConHijosVivosOEquiposReservados()
        ' Each rejected change must leave its document at its earlier state, as the next asserts
        ' check.
        Assert.Contains("tiene documentos hijos que no están cancelados", f_sit_cambiar(22, 4).a_str_html)
        Assert.Contains("tiene equipos reservados", f_sit_cambiar(24, 36).a_str_html)
        Assert.Equal(1, f_int_estado(22))
        Assert.Equal(33, f_int_estado(24))
    End Sub

    <Fact>
    Public Sub AlquilerCancelarOTDesasociaVisitaYQuitaReserva()
        ' f_str_nombre asserts that chk_visita exists, so a page without the box fails here
        ' instead of posting without it.
        f_sit_cambiar(27, 8, "chk_visita", "on")
        Assert.Equal(0L, Sitio.f_obj_valor("select count(*) from cnt_visitaFija where [id_documento.ot]=27"))
        f_sit_cambiar(29, 8, "chk_alquiler", "on")
        Assert.Equal(False, Sitio.f_obj_valor("select active from equ_detalleAlquiler where [id_documento.alquiler]=28"))
    End Sub

    <Fact>
    Public Sub AlquilerCancelarLiquidacionLiberaLosDetalles()
        f_sit_cambiar(31, 16)
        Assert.Equal(0L, Sitio.f_obj_valor("select count(*) from equ_detalleAlquiler where [id_documento.liquidacion]=31"))
    End Sub

    <Fact>
    Public Sub AlquilerNotaCreditoDevuelveSusElementos()
        f_sit_cambiar(33, 19)
        ' The two items of rental 32 are checked one by one because they end with different codes.
        Assert.Equal("DEV", Sitio.f_obj_valor("select detallealquiler_codigo from equ_detalleAlquiler where [id_documento.alquiler]=32 and id_catalogo=2"))
        Assert.Equal("ENT", Sitio.f_obj_valor("select detallealquiler_codigo from equ_detalleAlquiler where [id_documento.alquiler]=32 and id_catalogo=1"))
    End Sub

    <Fact>
    Public Sub ActualizarLosDocumentosAfectados()
        Dim l_sit As Sitio = f_sit_cambiar(35, 19)
        ' The second post clicks bti_actualizar using only the form the first response rendered,
        ' so that response must contain the button.
        Assert.Contains("Documentos afectados:<br/>REQ-1034", l_sit.a_str_html)
        l_sit.f_str_enviar("bti_actualizar")
        Assert.Equal(11, f_int_estado(34))
    End Sub

    <Fact>
    Public Sub FormatoDeImpresionQuedaConElDocumentoYSaleEnElCorreo()
        f_sit_cambiar(20, 7, "txt_correosAlternativos", "jefe@cliente1.test")
        ' Assert.Single means any file left in this folder from an earlier run breaks the test.
        Dim l_str_archivos() As String = Directory.GetFiles(Path.Combine(a_str_src, "archivos/ot/20"))
        Assert.Single(l_str_archivos)
        Assert.Contains(Path.GetFileName(l_str_archivos(0)), f_str_correoA("jefe@cliente1.test"))
    End Sub

    <Fact>
    Public Sub ArchivosGuardadosEnTablaSeAdjuntanYGuardan()
        ' Both settings are switched to '1' only for the two sends. Finally writes '0' back even
        ' when a send fails, so later tests see that value.
        capadatos.samm_datos.conexion.f_int_ejecutar("update gen_config set valor='1' where config in ('MostrarArchivosDocumento','tipoFuncionamiento')")
        Try
            ' "cbl_adjuntos$0" selects the first entry of the check box list by its name suffix.
            f_sit_cambiar(21, 7, "chk_adjuntar", "on", "txt_correosAlternativos", "obra@cliente1.test", "cbl_adjuntos$0", "on")
            f_sit_cambiar(2, 15, "txt_correosAlternativos", "compras@cliente1.test", "cbl_ItemsCotizacion$0", "on")
        Finally
            capadatos.samm_datos.conexion.f_int_ejecutar("update gen_config set valor='0' where config in ('MostrarArchivosDocumento','tipoFuncionamiento')")
        End Try
        ' The asserts run after the restore, so a failing assert cannot skip it.
        Assert.Equal(1L, Sitio.f_obj_valor("select count(*) from gen_archivo where tabla='ot' and idObjeto=21 and length(archivoBinario)>0"))
        Assert.Contains("plano.txt", f_str_correoA("obra@cliente1.test"))
        Assert.Contains("guia-rapida.txt", f_str_correoA("compras@cliente1.test"))
    End Sub

    <Fact>
    Public Sub RespuestasDeInventarioYTasaSeMuestran()
        Assert.Contains("popup_ventanaNuevo('doc_bodegasItem'", f_sit_cambiar(17, 23).a_str_html)
        Assert.Contains("itemDocumento.aspx?d=16", f_sit_cambiar(16, 23).a_str_html)
        ' An empty rate is answered with a prompt. The next post sends "4100,5" and the stored
        ' value is 4100.5, so the site reads the comma as the decimal separator.
        Assert.Contains("Escriba la tasa de cambio", f_sit_cambiar(19, 19, "txt_trm", "").a_str_html)
        f_sit_cambiar(19, 19, "txt_trm", "4100,5")
        Assert.Equal(4100.5, Sitio.f_obj_valor("select cambio from gen_moneda where id=2"))
        Assert.Equal(19, f_int_estado(19))
    End Sub

End Class
