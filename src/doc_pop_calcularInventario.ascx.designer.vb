Option Strict On
Option Explicit On


Partial Public Class controles_doc_pop_calcularInventario

    '''<summary>
    '''grv_programacion control.
    '''</summary>
    Protected WithEvents grv_programacion As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''contenido_grilla control.
    '''</summary>
    Protected WithEvents contenido_grilla As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''bti_aceptar control.
    '''</summary>
    Protected WithEvents bti_aceptar As Global.controles.BotonImagen

    '''<summary>
    '''pnl_inventario control.
    '''</summary>
    Protected WithEvents pnl_inventario As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.System.Web.HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property
End Class
