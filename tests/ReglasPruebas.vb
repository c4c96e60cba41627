Imports capadatos.samm_datos
Imports samm_logica

''' <summary>The rules the state change rests on, through the logic and the data layer on the demo database.</summary>
Public Class ReglasPruebas

    ''' <summary>Asks the logic to move the document, with no reason chosen, as user 1 of company 1.</summary>
    Private Shared Function f_str_cambiar(ByVal p_int_doc As Integer, ByVal p_int_estado As Integer, Optional ByVal p_str_notas As String = "") As String
        ' Clearing a_int_id_motivoestado drops any stored reason, so the logic sees no reason
        ' chosen.
        Dim l_doc As New doc_documento(p_int_doc, 1)
        l_doc.a_int_id_motivoestado = 0
        ' The result is "" on success and a code otherwise, as the tests below expect
        ' ("motivoObligatorio", "@", "#").
        Return New Documento().f_str_cambiarEstadoDocumento(l_doc, p_int_estado, "1", "", 1, "1", "1", p_str_notas)
    End Function

    Private Shared Function f_dbl_existencia(ByVal p_int_catalogo As Integer, ByVal p_int_bodega As Integer) As Double
        Return Sitio.f_obj_valor("select existencia from cat_catalogo_bodega where id_catalogo=@p0 and id_bodega=@p1", p_int_catalogo, p_int_bodega)
    End Function

    <Fact>
    Public Sub MotivoYNotasObligatoriosDetienenElCambio()
        ' Notes of only spaces count as missing. Document 13 keeps state 9 after its rejected
        ' call.
        Assert.Equal("motivoObligatorio", f_str_cambiar(12, 12, "con notas"))
        Assert.Equal("observacionObligatorio", f_str_cambiar(13, 10, "  "))
        Assert.Equal(9L, Sitio.f_obj_valor("select id_estadoTipoDocumento from doc_documento where id=13"))
    End Sub

    <Fact>
    Public Sub EstadoDeInventarioMueveLaExistencia()
        ' These calls change stock in the demo data, so the expected values hold only on the data
        ' as loaded.
        Assert.Equal("", f_str_cambiar(14, 19))
        Assert.Equal(7.0, f_dbl_existencia(2, 2))
        Assert.Equal("", f_str_cambiar(15, 23))
        Assert.Equal(3.0, f_dbl_existencia(3, 1))
    End Sub

    <Fact>
    Public Sub SalidaSinExistenciaOItemSinBodegaNoCambiaNada()
        ' After the rejection the stock stays at 2. None of the three rejected documents gets a
        ' history row.
        Assert.Equal("noPermiteSalidasRojo", f_str_cambiar(16, 23))
        Assert.Equal(2.0, f_dbl_existencia(5, 1))
        Assert.Equal("@", f_str_cambiar(17, 23))
        Assert.Equal("#", f_str_cambiar(18, 19))
        Assert.Equal(0L, Sitio.f_obj_valor("select count(*) from doc_documento_estadoTipoDocumento where id_documento in (16,17,18)"))
    End Sub

    <Fact>
    Public Sub CancelarSoloSinHijosVivos()
        ' f_bln_puedeCancelar takes a loaded document while f_bol_puedeCancelarPadre takes an id.
        ' Documents 22 and 23 give opposite answers in both.
        Assert.False(Documento.f_bln_puedeCancelar(New doc_documento(22, 1)))
        Assert.True(Documento.f_bln_puedeCancelar(New doc_documento(23, 1)))
        Assert.True(Documento.f_bol_puedeCancelarPadre(23))
        Assert.False(Documento.f_bol_puedeCancelarPadre(22))
    End Sub

    <Fact>
    Public Sub PermisosSonDelRol()
        Dim l_obj_seg As New Seguridad
        ' Only the first argument differs between these two asserts, so the answer depends on it.
        Assert.True(l_obj_seg.f_bol_tienePermisoArchivosDeBarraHerramientas(1, "documento", "adjuntarArchivo"))
        Assert.False(l_obj_seg.f_bol_tienePermisoArchivosDeBarraHerramientas(2, "documento", "adjuntarArchivo"))
        ' s_setPermisos is called before f_bln_tienePermiso, whose answers then differ per action
        ' on the same table.
        l_obj_seg.s_setPermisos(1)
        Assert.True(l_obj_seg.f_bln_tienePermiso("gen_moneda", "editar"))
        Assert.False(l_obj_seg.f_bln_tienePermiso("gen_moneda", "borrar"))
    End Sub

    <Fact>
    Public Sub ReglaDeCorreoReemplazaLasColumnasConocidas()
        Dim l_dtt As DataTable = Aplicacion.f_dtt_datosXtabla("doc_documento", "id=1", "*", "1")
        ' A bracketed column name is replaced by that column's value from the row. A name that is
        ' not a column, such as [nada], stays as written.
        Assert.Equal("id_tercero=1 and [nada]", samm_notificacion.Correo.f_str_reemplazarTextoXDatos("id_tercero=[id_tercero_cliente] and [nada]", l_dtt, "*"))
    End Sub

    <Fact>
    Public Sub CapaDeDatosGuardaYFiltraPorEmpresa()
        Dim l_doc As New doc_documento(4, 1)
        ' The first save returns "" on success. The value is then set back to 0 and saved again,
        ' so the shared document is left as it was.
        l_doc.a_int_id_usuario_enUso = 2
        Assert.Equal("", l_doc.f_strActualizar(Nothing))
        Assert.Equal(2, New doc_documento(4, 1).a_int_id_usuario_enUso)
        l_doc.a_int_id_usuario_enUso = 0
        l_doc.f_strActualizar(Nothing)
        Dim l_dtt As DataTable = doc_documento.f_dttdoc_documentos("id_tipodocumento=2", "id desc", "id", "1")
        ' Ordered by id descending, the first row is 29. The same filter with "2" as the last
        ' argument gives no rows.
        Assert.Equal(29L, l_dtt.Rows(0)("id"))
        Assert.Equal(0, doc_documento.f_dttdoc_documentos("id_tipodocumento=2", "", "id", "2").Rows.Count)
        Assert.Equal("Secundaria", cat_catalogo_bodega.f_dttcat_catalogo_bodegas("id_catalogo=7 and id_bodega=2", "", "gen_bodega_bodega").Rows(0)(0))
        Assert.Equal(500, columnas.f_int_tamanoColumna("doc_documento_estadoTipoDocumento", "notas"))
    End Sub

End Class
