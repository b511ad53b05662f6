<%@ Control AutoEventWireup="false" Inherits="samm_componentes.controles_doc_pop_entregarRequisicion" %>
<%@ Register TagPrefix="samm" Namespace="samm_controles" Assembly="sammcontroles" %>
<%@ Register TagPrefix="ctl" Namespace="controles" Assembly="sammcontroles" %>
<%@ Register TagPrefix="ajax" Namespace="AjaxControlToolkit" Assembly="AjaxControlToolkit" %>
<style>.input-error { border: 2px solid #c00; }</style>
<script type="text/javascript">
  // Empties the delivery text box of every row of the grid, in the column of that index.
  function limpiar(grid, columna) {
    var filas = document.getElementById(grid).rows;
    for (var i = 1; i < filas.length; i++) {
      var txt = filas[i].cells[columna] && filas[i].cells[columna].getElementsByTagName('input')[0];
      if (txt) txt.value = '';
    }
  }
  // Shows the label when what is typed, added to what was executed, goes above the planned quantity.
  function validarEntrega(txt, requerida, ejecutada, etiqueta) {
    var n = function (v) { return parseFloat(String(v).replace(',', '.')) || 0; };
    document.getElementById(etiqueta).style.display = n(txt.value) + n(ejecutada) > n(requerida) ? 'block' : 'none';
  }
  // Lets a key through when it is a digit, or a control key, or the first minus (negativos) or decimal separator (not entero).
  function pulsaNumero(e, id, negativos, entero, separador) {
    var c = e.key || String.fromCharCode(e.which || e.keyCode);
    if (c.length > 1 || /\d/.test(c)) return true;
    var valor = document.getElementById(id).value;
    if (c == '-' && negativos) return valor.indexOf('-') < 0;
    if (c == separador && !entero) return valor.indexOf(separador) < 0;
    return false;
  }
</script>
<table>
  <tr><td><asp:Label ID="lbl_bodega" runat="server" /></td><td><samm:controles_busquedaAvanzada ID="bus_bodega" runat="server" a_str_tabla="gen_bodega" /></td></tr>
  <tr><td><asp:Label ID="lbl_usuario" runat="server" /></td><td><samm:controles_busquedaAvanzada ID="bus_usuario" runat="server" a_str_tabla="seg_usuario" /></td></tr>
  <tr><td><asp:Label ID="lbl_salida" runat="server" /></td><td><samm:controles_busquedaAvanzada ID="bus_salida" runat="server" a_str_tabla="doc_subtipoDocumento" /></td></tr>
</table>
<asp:Label ID="lbl_bodegasDif" runat="server" Visible="false" />
<asp:LinkButton ID="bti_limpiar" runat="server" />
<asp:GridView ID="grd_entrega" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:TemplateField HeaderText="Referencia" SortExpression="referencia"><ItemTemplate>
      <asp:Label ID="lbl_id" runat="server" Text='<%# Eval("id") %>' Visible="false" /><%# Eval("referencia") %>
    </ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="item" HeaderText="Ítem" SortExpression="item" />
    <asp:TemplateField HeaderText="Planeado" SortExpression="cantidadPlaneado"><ItemTemplate>
      <asp:Label ID="lbl_cantidadPlaneado" runat="server" Text='<%# Eval("cantidadPlaneado") %>' />
    </ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="Ejecutado" SortExpression="cantidadEjecutado"><ItemTemplate>
      <asp:Label ID="lbl_ejecutado" runat="server" Text='<%# Eval("cantidadEjecutado") %>' />
    </ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="Existencia" SortExpression="existencia"><ItemTemplate>
      <asp:Label ID="lbl_existencia" runat="server" Text='<%# Eval("existencia") %>' />
    </ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="ent">
      <HeaderTemplate><asp:Label ID="lbl_entregar" runat="server" /></HeaderTemplate>
      <ItemTemplate>
        <asp:TextBox ID="txt_entrega" runat="server" Text="0" Columns="6" />
        <ajax:FilteredTextBoxExtender ID="ftb_entrega" runat="server" TargetControlID="txt_entrega" />
      </ItemTemplate>
    </asp:TemplateField>
    <asp:BoundField DataField="localizacion" HeaderText="Localización" SortExpression="localizacion" />
  </Columns>
</asp:GridView>
<asp:Label ID="lbl_observaciones" runat="server" /><br />
<asp:TextBox ID="txt_observaciones" runat="server" TextMode="MultiLine" /><br />
<asp:Label ID="lbl_entregasNegativas" runat="server" style="display:none" />
<ctl:BotonImagen ID="bti_aceptar" runat="server" AlternateText="Aceptar" />
<asp:Label ID="lbl_mensaje" runat="server" />
