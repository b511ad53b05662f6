<%@ Page AutoEventWireup="false" Inherits="inicio" %>
<html><head><meta charset="utf-8" /><title>samm</title></head><body><form id="form1" runat="server">
<asp:ScriptManager ID="scm" runat="server" />
<asp:Label ID="lbl_usuario" runat="server" />
<asp:PlaceHolder ID="plh_tabs" runat="server" />
<asp:PlaceHolder ID="plh_componente" runat="server" />
<p>Aceptar: <asp:Label ID="lbl_aceptar" runat="server" /></p>
</form></body></html>
