<%@ Page Inherits="inicio" %>
<html><head><title>samm</title></head><body><form id="form1" runat="server">
<asp:Label ID="lbl_usuario" runat="server" />
</form></body></html>
