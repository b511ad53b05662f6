<%@ Page AutoEventWireup="false" Inherits="samm_web.forms_general_exportarDatos" %>
<html><body><form id="form1" runat="server"></form></body></html>
