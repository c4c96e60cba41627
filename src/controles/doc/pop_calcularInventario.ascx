<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_doc_pop_calcularInventario" %>
<%@ Register Assembly="sammcomponentes" Namespace="controles" TagPrefix="cc" %>
<asp:Panel ID="pnl_inventario" runat="server">
  <div id="contenido_grilla" runat="server">
    <asp:GridView ID="grv_programacion" runat="server" AutoGenerateColumns="false" EmptyDataText="El documento no tiene ítems.">
      <Columns>
        <asp:TemplateField HeaderText="Ítem">
          <ItemTemplate>
            <%# Eval("itemdocumento") %>
            <asp:Label ID="lbl_id" runat="server" Text='<%# Eval("id") %>' style="display:none" />
            <asp:Label ID="lbl_id_catalogo" runat="server" Text='<%# Eval("id_catalogo") %>' style="display:none" />
            <asp:Label ID="lbl_id_bodega" runat="server" Text='<%# Eval("id_bodega") %>' style="display:none" />
            <asp:Label ID="lbl_cantidadPlaneada" runat="server" style="display:none" />
          </ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Bodega">
          <ItemTemplate><asp:Label ID="lbl_bodega" runat="server" Text='<%# HttpUtility.HtmlEncode(Eval("gen_bodega_bodega")) %>' /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Existencia">
          <ItemTemplate><asp:Label ID="lbl_existencia" runat="server" Text="0" /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Conteo anterior">
          <ItemTemplate><asp:Label ID="lbl_conteoPrevio" runat="server" Text='<%# HttpUtility.HtmlEncode(Eval("detalle")) %>' /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Conteo">
          <ItemTemplate><asp:TextBox ID="txt_cantidadPlaneado" runat="server" Columns="8" Text='<%# Eval("detalle") %>' /></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Ajuste">
          <ItemTemplate><asp:Label ID="lbl_cantidadAjuste" runat="server" Text='<%# Eval("cantidad_ajuste") %>' /></ItemTemplate>
        </asp:TemplateField>
      </Columns>
    </asp:GridView>
  </div>
  <cc:BotonImagen ID="bti_aceptar" runat="server" ImageUrl="~/images/aceptar.png" AlternateText="Aceptar" ToolTip="Aceptar" />
</asp:Panel>
