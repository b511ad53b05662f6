<%@ Control AutoEventWireup="false" Inherits="samm_componentes.forms_equ_inc_atendidosCampana" %>
<%@ Register TagPrefix="samm" Namespace="samm_controles" Assembly="sammcontroles" %>
<samm:controles_grilla ID="griEquipos" runat="server" />
