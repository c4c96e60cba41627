<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="samm_componentes.forms_doc_documento" %>
<%-- Stands in for the application's document page and for its sign-in (see documento.aspx.vb). --%>
<!DOCTYPE html>
<html>
<head runat="server">
  <meta charset="utf-8" />
  <title>Documento</title>
</head>
<body>
  <form id="frm_documento" runat="server">
    <asp:ScriptManager ID="scm_documento" runat="server" />
    <h2><asp:Label ID="lbl_documento" runat="server" /></h2>
    <p>Estado: <b><asp:Label ID="lbl_estadoDocumento" runat="server" /></b></p>
    <asp:GridView ID="grv_items" runat="server" />
    <hr />
    <asp:PlaceHolder ID="plh_pop" runat="server" />
  </form>
</body>
</html>
