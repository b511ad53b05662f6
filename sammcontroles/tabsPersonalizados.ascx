<%@ Control AutoEventWireup="false" Inherits="samm_controles.controles_general_tabsPersonalizados" %>
<table id="tblTabs" runat="server"><tr></tr></table>
