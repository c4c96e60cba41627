<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_controles.controles_general_fechaAvanzada" %>
<input type="text" id="txt_fecha" runat="server" />
