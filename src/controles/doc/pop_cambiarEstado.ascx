<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_doc_pop_cambiarEstado" %>
<%@ Register Src="~/controles/general/fechaAvanzada.ascx" TagPrefix="uc" TagName="fechaAvanzada" %>
<%@ Register Assembly="sammcomponentes" Namespace="controles" TagPrefix="cc" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<div class="pop_cambiarEstado">
  <asp:Label ID="lbl_mensaje" runat="server" ForeColor="Red" />
  <asp:Label ID="lbl_error" runat="server" ForeColor="Red" Visible="false" />
  <table>
    <tr>
      <td><asp:Label ID="lbl_estado" runat="server" /></td>
      <td>
        <asp:DropDownList ID="drp_estados" runat="server" />
        <asp:RequiredFieldValidator ID="rfv_estados" runat="server" ControlToValidate="drp_estados" InitialValue="" Display="Dynamic" ForeColor="Red" ErrorMessage="Seleccione el estado." />
        <asp:Panel ID="pnl_color" runat="server" style="display:inline-block;width:14px;height:14px;border:1px solid #999;vertical-align:middle" />
        <asp:Label ID="lbl_avisoOrden" runat="server" ForeColor="Red" Text="El estado elegido es anterior al estado actual." />
        <br /><asp:Label ID="lbl_descripcion" runat="server" />
        <asp:DropDownList ID="drp_total" runat="server" style="display:none" />
        <asp:DropDownList ID="drp_colores" runat="server" style="display:none" />
        <asp:DropDownList ID="drp_orden" runat="server" style="display:none" />
        <asp:DropDownList ID="drp_descripcion" runat="server" style="display:none" />
        <asp:DropDownList ID="drp_inventario" runat="server" style="display:none" />
      </td>
    </tr>
    <tr id="tr_motivo" runat="server" style="display:none">
      <td><asp:Label ID="lbl_motivo" runat="server" Text="Motivo" /></td>
      <td>
        <select id="drp_motivos" runat="server"></select>
        <asp:RequiredFieldValidator ID="rfv_motivoObligatorio" runat="server" ControlToValidate="drp_motivos" InitialValue="0" Enabled="false" Display="Dynamic" ForeColor="Red" ErrorMessage="Seleccione el motivo." />
        <asp:HiddenField ID="hdd_motivoSeleccionado" runat="server" />
      </td>
    </tr>
    <tr id="tr_trm" runat="server" style="display:none">
      <td><asp:Label ID="lbl_trm" runat="server" Text="Tasa de cambio (TRM)" /></td>
      <td>
        <asp:TextBox ID="txt_trm" runat="server" />
        <ajaxToolkit:FilteredTextBoxExtender ID="ftb_trm" runat="server" TargetControlID="txt_trm" />
      </td>
    </tr>
    <tr id="tr_cancelaPadre" runat="server">
      <td colspan="2"><asp:CheckBox ID="chb_cancelaPadre" runat="server" /></td>
    </tr>
    <tr id="tr_visita" runat="server">
      <td colspan="2"><asp:CheckBox ID="chk_visita" runat="server" /></td>
    </tr>
    <tr id="tr_alquiler" runat="server">
      <td colspan="2"><asp:CheckBox ID="chk_alquiler" runat="server" /></td>
    </tr>
    <tr id="tr_remisionALQ" runat="server">
      <td><asp:Label ID="lbl_fechamovimiento" runat="server" /></td>
      <td><uc:fechaAvanzada ID="fec_remision" runat="server" /></td>
    </tr>
    <tr>
      <td><asp:Label ID="lbl_notas" runat="server" Text="Notas" /></td>
      <td>
        <asp:TextBox ID="txt_notas" runat="server" TextMode="MultiLine" Rows="4" Columns="50" />
        <asp:RequiredFieldValidator ID="rfv_notas" runat="server" ControlToValidate="txt_notas" Enabled="false" Display="Dynamic" ForeColor="Red" ErrorMessage="Escriba las notas." />
        <br /><asp:Label ID="lbl_maxNotas" runat="server" ForeColor="Red" />
        <asp:Panel ID="pnl_comentario" runat="server"><asp:CheckBox ID="chk_comentario" runat="server" /></asp:Panel>
      </td>
    </tr>
    <tr>
      <td><asp:Label ID="lbl_responderA" runat="server" /></td>
      <td><asp:TextBox ID="txt_respondera" runat="server" Columns="40" /></td>
    </tr>
  </table>
  <div id="div_envios" runat="server">
    <asp:Label ID="lbl_correos" runat="server" />
    <asp:RadioButtonList ID="rbl_tipoTabla" runat="server" RepeatDirection="Horizontal">
      <asp:ListItem Value="dest" Text="Nombre" Selected="True" />
      <asp:ListItem Value="corr" Text="Correo" />
      <asp:ListItem Value="tipodest" Text="Tipo de destinatario" />
    </asp:RadioButtonList>
    <div id="div_correos" runat="server">
      <asp:DataList ID="dtl_correos" runat="server" RepeatColumns="3">
        <ItemTemplate>
          <table id="tbl_correos" runat="server" style="cursor:pointer">
            <tr><td>
              <span class="dest"><%# HttpUtility.HtmlEncode(Eval("destinatario")) %></span>
              <asp:Label ID="lbl_correo" runat="server" CssClass="corr" Text='<%# HttpUtility.HtmlEncode(Eval("correo")) %>' />
              <asp:Label ID="lbl_tipodestinatario" runat="server" CssClass="tipodest" Text='<%# HttpUtility.HtmlEncode(Eval("tipodestinatario")) %>' />
            </td></tr>
          </table>
        </ItemTemplate>
      </asp:DataList>
    </div>
    <asp:TextBox ID="txt_correosAlternativos" runat="server" TextMode="MultiLine" Rows="2" Columns="50" />
    <asp:RegularExpressionValidator ID="rev_correosAlternativos" runat="server" ControlToValidate="txt_correosAlternativos" Display="Dynamic" ForeColor="Red" />
    <span id="span_adjuntar" runat="server"><asp:CheckBox ID="chk_adjuntar" runat="server" /></span>
    <div>
      <img id="img_impresion" runat="server" src="~/images/adjuntos.png" alt="" style="cursor:pointer" />
      <asp:CheckBox ID="chb_impresion" runat="server" />
      <asp:CheckBoxList ID="cbl_impresion" runat="server" />
    </div>
    <div>
      <img id="img_adjuntos" runat="server" src="~/images/adjuntos.png" alt="" style="cursor:pointer" />
      <asp:CheckBox ID="chb_adjuntos" runat="server" />
      <asp:CheckBoxList ID="cbl_adjuntos" runat="server" />
    </div>
    <div>
      <img id="img_adjuntosEquipo" runat="server" src="~/images/adjuntos.png" alt="" style="cursor:pointer" />
      <asp:CheckBox ID="chb_adjuntosEquipo" runat="server" />
      <asp:CheckBoxList ID="cbl_adjuntosEquipo" runat="server" />
    </div>
    <div>
      <img id="img_adjuntosModelo" runat="server" src="~/images/adjuntos.png" alt="" style="cursor:pointer" />
      <asp:CheckBox ID="chb_adjuntosModelo" runat="server" />
      <asp:CheckBoxList ID="cbl_adjuntosModelo" runat="server" />
    </div>
    <div>
      <img id="img_adjuntosFamilia" runat="server" src="~/images/adjuntos.png" alt="" style="cursor:pointer" />
      <asp:CheckBox ID="chb_adjuntosFamilia" runat="server" />
      <asp:CheckBoxList ID="cbl_adjuntosFamilia" runat="server" />
    </div>
    <div>
      <img id="img_ItemsCotizacion" runat="server" src="~/images/adjuntos.png" alt="" style="cursor:pointer" />
      <asp:CheckBox ID="chb_ItemsCotizacion" runat="server" />
      <asp:CheckBoxList ID="cbl_ItemsCotizacion" runat="server" />
    </div>
    <asp:HiddenField ID="hdd_correosDefecto" runat="server" />
    <asp:HiddenField ID="hdd_reportes" runat="server" />
  </div>
  <asp:ValidationSummary ID="vlsFormulario" runat="server" ForeColor="Red" />
  <%-- Mono's image button posts back even when the client validation fails: OnClientClick stops it. --%>
  <cc:BotonImagen ID="bti_aceptar" runat="server" ImageUrl="~/images/aceptar.png" AlternateText="Aceptar" ToolTip="Aceptar"
    OnClientClick='if (typeof Page_ClientValidate == "function" && !Page_ClientValidate("")) return false;' />
  <table id="tbl_actualizarDocumentos" runat="server" visible="false">
    <tr><td>
      <asp:Label ID="lbl_listadoDocumentos" runat="server" />
      <asp:Label ID="lbl_docPrincipal" runat="server" style="display:none" />
      <cc:BotonImagen ID="bti_actualizar" runat="server" ImageUrl="~/images/actualizar.png" AlternateText="Actualizar" ToolTip="Actualizar los documentos" CausesValidation="false" />
    </td></tr>
  </table>
</div>
