''' <summary>The jobs of the "calcular inventario" pop-up, through the document page.</summary>
Public Class CalcularInventarioPruebas

    <Fact>
    Public Sub AbrirMuestraBodegaYExistencia()
        Dim l_str As String = New Sitio(36, "calcularInventario").a_str_html
        Assert.Contains("Principal A-4", l_str)
        Assert.Contains("12.5", l_str)
        Assert.Contains("No asignada", l_str)
    End Sub

    <Fact>
    Public Sub AceptarGuardaElConteoYLaDiferencia()
        Dim l_sit As New Sitio(36, "calcularInventario")
        Assert.Matches("lbl_conteoPrevio[^>]*>10<", l_sit.f_str_enviar("bti_aceptar", "ctl02$txt_cantidadPlaneado", "10"))
        Assert.Equal("10", Sitio.f_obj_valor("select detalle from doc_itemDocumento where id_documento=36 and id_catalogo=6"))
        Assert.Equal(2.0, Sitio.f_obj_valor("select cantidadPlaneado from doc_itemDocumento where id_documento=36 and id_catalogo=6"))
        ' A cleared count is saved with no adjustment, and the rows after it are saved too.
        l_sit.f_str_enviar("bti_aceptar", "ctl02$txt_cantidadPlaneado", "", "ctl03$txt_cantidadPlaneado", "13,5")
        Assert.Equal(0.0, Sitio.f_obj_valor("select cantidadPlaneado from doc_itemDocumento where id_documento=36 and id_catalogo=6"))
        Assert.Equal(1.0, Sitio.f_obj_valor("select cantidadPlaneado from doc_itemDocumento where id_documento=36 and id_catalogo=7 and id_bodega=2"))
    End Sub

End Class
