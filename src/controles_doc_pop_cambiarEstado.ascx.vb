' Declares the page controls (a hidden field, a validator, labels, a radio list, a container and
' two images) and two instance fields of a Componente subclass. Both fields are set by their
' initializers when an instance is built.
Imports samm_entidades
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class controles_doc_pop_cambiarEstado
    Inherits Componente

    Protected WithEvents hdd_correosDefecto As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents rfv_estados As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lbl_motivo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_trm As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_notas As Global.System.Web.UI.WebControls.Label
    Protected WithEvents rbl_tipoTabla As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents div_correos As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents img_impresion As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents img_adjuntos As Global.System.Web.UI.HtmlControls.HtmlImage

#Region "Atributos"
    ''' <summary>
    ''' Filled from the factory call each time an instance is created; the class holds it only
    ''' through the ILiquidacionAlquiler interface.
    ''' </summary>
    Private t_obj_liq As samcore.ILiquidacionAlquiler = samcore.FabricaLiquidacionAlquiler.f_obj_liquidacionAlquiler()
    ''' <summary>
    ''' The maximum file size is formatted to two decimals, then converted back with CInt, so 10
    ''' becomes "10.00" and then 10.
    ''' </summary>
    Public a_tamanoA As Integer = CInt(String.Format("{0:F2}", samm_web.web.f_int_tamanoMaximoArchivo()))
#End Region

    ''' <summary>
    ''' Empty, since all setup happens in the field initializers.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
