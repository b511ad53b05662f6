<%@ Control AutoEventWireup="false" Inherits="samm_componentes.controles_equ_pop_buscarXatributos" %>
<%@ Register TagPrefix="samm" Namespace="samm_controles" Assembly="sammcontroles" %>
<%@ Register TagPrefix="ctl" Namespace="controles" Assembly="sammcontroles" %>
<%-- The attribute type ids (cat_tipoAtributo): 2 Fecha, 3 Opcion, 4 criticidad, 5 OpcionMultiple, 6 Entero, 7 Numerico, 8 Decimal. --%>
<table>
  <tr><td><asp:Label ID="lblFamilia" runat="server" Text="Familia" /></td><td><samm:controles_busquedaAvanzada ID="busFamilia" runat="server" /></td></tr>
  <tr><td><asp:Label ID="lblMarca" runat="server" Text="Marca" /></td><td><samm:controles_busquedaAvanzada ID="busMarca" runat="server" /></td></tr>
  <tr><td colspan="2"><asp:Label ID="lblAtributos" runat="server" Text="Atributos" /></td></tr>
  <tr><td><asp:Label ID="lbl_modelo" runat="server" Text="Modelo" /></td><td><samm:controles_busquedaAvanzada ID="bus_modeloEquipo" runat="server" /></td></tr>
  <tr><td><asp:Label ID="lbl_seccion" runat="server" Text="Sección" /></td><td><samm:controles_busquedaAvanzada ID="bus_seccion" runat="server" /></td></tr>
</table>
<asp:GridView ID="grvAtributos" runat="server" AutoGenerateColumns="false" ShowHeader="false">
  <Columns>
    <asp:TemplateField><ItemTemplate>
      <asp:Label ID="lbl" runat="server" Text='<%# Eval("id") %>' Visible="false" />
      <asp:Label ID="lbl_1" runat="server" Text='<%# Eval("id_tipoAtributo") %>' Visible="false" />
      <%# Eval("atributo") %>
    </ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate>
      <asp:PlaceHolder runat="server" Visible='<%# "345".Contains(Eval("id_tipoAtributo").ToString()) %>'><asp:DropDownList ID="drp" runat="server" /></asp:PlaceHolder>
      <samm:controles_general_fechaAvanzada ID="fec_desde" runat="server" Visible='<%# Eval("id_tipoAtributo").ToString() == "2" %>' />
      <samm:controles_general_fechaAvanzada ID="fec_hasta" runat="server" Visible='<%# Eval("id_tipoAtributo").ToString() == "2" %>' />
      <asp:TextBox ID="txt_valor_desde" runat="server" Visible='<%# Eval("id_tipoAtributo").ToString() == "6" %>' />
      <asp:TextBox ID="txt_valor_hasta" runat="server" Visible='<%# Eval("id_tipoAtributo").ToString() == "6" %>' />
      <asp:TextBox ID="txt_texto" runat="server" Visible='<%# "78".Contains(Eval("id_tipoAtributo").ToString()) %>' />
    </ItemTemplate></asp:TemplateField>
  </Columns>
</asp:GridView>
<asp:CheckBox ID="chb_combinarBusquedaFormulario" runat="server" />
<asp:Label ID="lbl_mensaje" runat="server" />
<ctl:BotonImagen ID="btiAceptar" runat="server" AlternateText="Aceptar" />
