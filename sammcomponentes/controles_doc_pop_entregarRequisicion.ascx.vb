' Shows a requisition's inventory items in a grid, lets the user type quantities to deliver from a
' chosen warehouse, and posts them as an outgoing document. s_establecerParametro stores the
' record id, then s_inicializarControles fills the warehouse, receiving user and output subtype
' pickers, and s_cargarItems binds the grid using that warehouse. Changing the warehouse or
' sorting reloads the grid. On accept, an optional over-delivery check runs first; then the grid
' is turned into a table by f_dtt_datosTabla and passed to samm_logica.Documento.f_str_entregarRQ.
' Sort column, sort direction and the negative-delivery flag are kept in ViewState so they survive
' postbacks.
Imports capadatos
Imports samm_web.web
Imports System.Collections.Generic
Imports System.Reflection

''' <summary>
''' Pop-up control that delivers the items of a requisition; while saving it takes the document's
''' in-use lock through f_str_verificarUsuario and clears it again in s_desasignar.
''' </summary>
Public Class controles_doc_pop_entregarRequisicion
    Inherits Componente

#Region "PROPIEDADES"
    ''' <summary>
    ''' Sort direction kept in ViewState. Before the first sort it reads Nothing, which converts to
    ''' False, so the first sort click switches it to ascending.
    ''' </summary>
    Public Property a_bln_ascendente As Boolean
        Get
            Return ViewState("a_bln_ascendente")
        End Get
        Set(value As Boolean)
            ViewState("a_bln_ascendente") = value
        End Set
    End Property
    ''' <summary>
    ''' Column name used as the DataView sort key. While unset it is Nothing, which VB's &lt;&gt; ""
    ''' comparison treats as empty, so s_cargarItems leaves the rows in query order.
    ''' </summary>
    Public Property a_str_campo As String
        Get
            Return ViewState("a_str_campo")
        End Get
        Set(value As String)
            ViewState("a_str_campo") = value
        End Set
    End Property
    ''' <summary>
    ''' Filled by s_cargarItems from the document subtype. It is later read by
    ''' grd_entrega_RowDataBound and bti_aceptar_Click, so the grid must be loaded before either one
    ''' relies on it.
    ''' </summary>
    Public Property a_bln_entregasNegativas As Boolean
        Get
            Return ViewState("a_bln_entregasNegativas")
        End Get
        Set(value As Boolean)
            ViewState("a_bln_entregasNegativas") = value
        End Set
    End Property
#End Region

#Region "MANEJADORES_EVENTOS_PAGINA"

    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        MyBase.s_establecerParametro(p_str)
        ' The parameter must be a numeric record id, otherwise CInt throws. Initialisation must
        ' come before loading because it sets the suggested warehouse that s_cargarItems reads.
        a_int_idRegistro = CInt(p_str)

        s_inicializarControles()
        s_cargarItems()
    End Sub

#End Region

#Region "FUNCIONES Y SUBS "
    Private Sub s_inicializarControles()
        bti_limpiar.Visible = False
        ' Active warehouses assigned to the current user. Each id is appended with a trailing
        ' comma, and the last row flagged sugerir becomes the suggestion. For example, rows (3,
        ' not suggested) and (7, suggested) give "3,7," and suggestion 7.
        Dim dtt_bodega As DataTable = samm_datos.gen_bodega_usuario.f_dttgen_bodega_usuarios("active=1 and " & "id_usuario=" & f_int_usuarioActual(), "", "id_bodega,sugerir", f_str_empresaActual)
        Dim int_bodegaSugerida As Integer = 0
        Dim str_bodegas As String = ""
        For Each drw_bodega As DataRow In dtt_bodega.Rows
            str_bodegas = str_bodegas & drw_bodega.Item("id_bodega") & ","
            If CBool(drw_bodega.Item("sugerir")) Then
                int_bodegaSugerida = CInt(drw_bodega.Item("id_bodega"))
            End If
        Next
        If str_bodegas <> "" Then
            ' Drops only the final comma, so "3,7," becomes "3,7" for the IN filter below.
            str_bodegas = str_bodegas.Remove(str_bodegas.LastIndexOf(","), 1)
        End If
        grd_entrega.AllowSorting = True
        lbl_bodega.Text = f_str_textoDesdeArchivoRecurso("res_metadata", "gen_bodega_bodega")
        lbl_usuario.Text = f_str_textoDesdeArchivoRecurso("res_metadata", "doc_documento_salida_id_usuario_recibe")
        lbl_salida.Text = f_str_textoDesdeArchivoRecurso("res_metadata", "doc_documento_salida_documento_salida")
        lbl_bodegasDif.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "bodegasDif")
        lbl_observaciones.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "observaciones")

        bus_bodega.s_enlazar()
        bus_usuario.a_str_filtros = "habilitado=1"
        bus_usuario.s_enlazar()

        If a_int_idRegistro > 0 Then
            Dim obj_requisicion As New samm_datos.doc_documento_requisicion(a_int_idRegistro, f_int_usuarioActual)
            ' Finds document flows whose origin is this requisition's subtype, in either its
            ' current state or state 0 (any state), and whose destination is an outgoing document
            ' type.
            Dim dtt_salida As DataTable = samm_datos.doc_flujoDocumento.f_dttdoc_flujoDocumentos("(id_estadoTipoDocumento_origen=" & obj_requisicion.a_int_id_estadoTipoDocumento & " " & _
                "or id_estadoTipoDocumento_origen=0) and id_subtipoDocumento_origen=" & obj_requisicion.a_int_id_subtipoDocumento & " " & _
                "and doc_subtipoDocumento_destino_id_tipoDocumento =" & eTipoDocumento.Salida _
                , "", "id,id_subtipoDocumento_destino as id_destino", f_str_empresaActual("doc_flujoDocumento"))

            If dtt_salida.Rows.Count > 0 Then
                ' Limits the output subtype picker to the destination subtypes of those flows.
                bus_salida.a_str_filtroTemporal = "id in (" & samm_logica.Miscelanea.f_str_campoToComas(dtt_salida, "id_destino", ",") & ")"
                bus_bodega.Visible = True
                ' With no assigned warehouses the picker is left unfiltered.
                If str_bodegas <> "" Then bus_bodega.a_str_filtros = " id in(" & str_bodegas & ")"
                If int_bodegaSugerida > 0 Then bus_bodega.ValorSeleccionado = int_bodegaSugerida
                bus_bodega.s_enlazar()


                bus_salida.Visible = True
                bus_salida.a_str_filtros = "id_tipoDocumento=" & eTipoDocumento.Salida
                bus_salida.s_enlazar()
                bti_aceptar.Enabled = True

                ' With exactly one allowed destination, it is preselected and locked so the user
                ' cannot change it.
                If dtt_salida.Rows.Count = 1 Then
                    bus_salida.ValorSeleccionado = CInt(dtt_salida.Rows(0).Item("id_destino"))
                    bus_salida.a_bol_deshabilitar = True
                End If
            Else
                ' No flow leads from this state to an outgoing document, so delivery is blocked
                ' and the pickers are hidden.
                lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "estadoNoPermitidoGuardar")
                bus_bodega.Visible = False
                bus_salida.Visible = False
                bti_aceptar.Enabled = False
            End If
        Else
            bus_bodega.Visible = False
            bti_aceptar.Enabled = False
        End If

        ' Wires the clear button to the client-side limpiar function. It passes the grid's client
        ' id and the index of the column whose header is "ent", and returning false stops the
        ' postback.
        bti_limpiar.Attributes("onClick") = "javascript:limpiar('" & grd_entrega.ClientID & "'," & f_int_index("ent") & ");return false;"

    End Sub

    ''' <summary>
    ''' Returns the index of the last column whose header text matches exactly. If none matches, it
    ''' returns 0, the default value of an unassigned VB function result.
    ''' </summary>
    Private Function f_int_index(ByVal p_str_nombreColumna As String) As Integer
        Dim int_index As Integer
        For int_index = 0 To grd_entrega.Columns.Count - 1
            If grd_entrega.Columns(int_index).HeaderText = p_str_nombreColumna Then
                f_int_index = int_index
            End If
        Next

    End Function

    Private Sub s_cargarItems()
        Dim bln_visible As Boolean = True
        ' Nothing loads until a warehouse is selected. Without one, the grid keeps whatever it
        ' last bound.
        If bus_bodega.ValorSeleccionado > 0 Then
            Dim obj_bodega As New samm_datos.gen_bodega(bus_bodega.ValorSeleccionado, -1)
            Dim str_empresa As String = f_str_empresaActual("cat_catalogo_bodega")
            ' Loads the document's items whose catalog subtype belongs to an active,
            ' inventory-affecting catalog type. existencia starts as a 0.0 placeholder that is
            ' filled per row below.
            Dim dtt_datos As DataTable = samm_datos.doc_itemDocumento.f_dttdoc_itemDocumentos("id_catalogo>0 and cat_catalogo_id_subtipoCatalogo in (select id from cat_subtipocatalogo where active=1 and id_tipoCatalogo in(select id from cat_tipoCatalogo where " & _
                "afectaInventario=1 and active=1)) and id_documento=" & a_int_idRegistro, "", "id,id_catalogo,id_bodega,itemDocumento as item,cantidadPlaneado,cantidadEjecutado,0.0 as existencia,cat_catalogo_codigoInventario as referencia,gen_bodega_usaLocalizacion", f_str_empresaActual("doc_itemdocumento"))
            dtt_datos.Columns.Add(New DataColumn("localizacion", GetType(String)))
            Dim int_bodega As Integer = -1
            ' Only warehouses without location tracking are handled here. Location-tracking
            ' warehouses fall to the branch that clears the grid and shows the ajustaLocal
            ' message.
            If Not obj_bodega.a_bol_usaLocalizacion Then

                For Each dtrw_documento As DataRow In dtt_datos.Rows
                    ' Looks up stock for each item in the selected warehouse and uses the first
                    ' match. If the stock text does not parse, existencia stays 0.
                    Dim dtt_catalogo As DataTable = samm_datos.cat_catalogo_bodega.f_dttcat_catalogo_bodegas("active=1 and id_catalogo=" & dtrw_documento.Item("id_catalogo") & " and id_bodega=" & obj_bodega.a_int_id, "", "id,existencia, localizacion", str_empresa)
                    If dtt_catalogo.Rows.Count > 0 Then
                        Dim dbl_existencia As Double = 0
                        Double.TryParse(dtt_catalogo.Rows(0).Item("existencia"), dbl_existencia)
                        dtrw_documento.Item("existencia") = dbl_existencia
                        dtrw_documento.Item("localizacion") = dtt_catalogo.Rows(0).Item("localizacion")
                        ' Any item with a non-empty location keeps the last grid column visible.
                        ' If none has one, that column is hidden after binding.
                        If dtrw_documento.Item("localizacion") <> "" And bln_visible Then
                            bln_visible = False
                        End If
                    End If
                    ' The first row's warehouse is the reference. Any later row from a different
                    ' warehouse shows the mixed-warehouses label, which is never hidden here.
                    If int_bodega <> -1 Then
                        If int_bodega <> dtrw_documento.Item("id_bodega") Then
                            lbl_bodegasDif.Visible = True

                        End If
                    Else
                        int_bodega = dtrw_documento.Item("id_bodega")
                    End If
                Next

                If a_str_campo <> "" Then
                    If a_bln_ascendente Then
                        dtt_datos.DefaultView.Sort = a_str_campo & " asc"
                    Else
                        dtt_datos.DefaultView.Sort = a_str_campo & " desc"
                    End If
                    ' ToTable materialises the sorted view, so the grid binds rows in that order.
                    dtt_datos = dtt_datos.DefaultView.ToTable
                End If

                ' obtener si se validan las entregas si va a ser un documento entrega
                Dim obj_requisicion As New samm_datos.doc_documento_requisicion(a_int_idRegistro, f_int_usuarioActual)

                ' a_bln_entregasNegativas is recalculated only for requisitions; otherwise it keeps the
                ' value left in ViewState.
                If obj_requisicion.a_int_id_tipodocumento = eTipoDocumento.Requisicion Then
                    Dim objSubtDoc = New samm_datos.doc_subtipoDocumento(obj_requisicion.a_int_id_subtipoDocumento, f_int_usuarioActual)
                    Dim isResultBoolean As Boolean = False
                    a_bln_entregasNegativas = False

                    ' --- Usar reflexión para acceder a la propiedad ---
                    Dim tipo As Type = objSubtDoc.[GetType]()
                    ' The flag is looked up by name, first as a public or non-public property,
                    ' then as a field. If it is missing or not a Boolean, a_bln_entregasNegativas stays
                    ' False.
                    Dim propiedad As PropertyInfo = tipo.GetProperty("a_bol_entregasNegativas", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)

                    If propiedad IsNot Nothing Then
                        ' Obtiene el valor de la propiedad del objeto
                        Dim valor As Object = propiedad.GetValue(objSubtDoc, Nothing)
                        ' Verifica si es un valor booleano
                        If valor IsNot Nothing AndAlso TypeOf valor Is Boolean Then
                            a_bln_entregasNegativas = CBool(valor)
                            isResultBoolean = True
                        End If
                    End If

                    ' Si no es una propiedad, intenta acceder al campo
                    If Not isResultBoolean Then
                        Dim campo As FieldInfo = tipo.GetField("a_bol_entregasNegativas", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
                        If campo IsNot Nothing Then
                            Dim valor As Object = campo.GetValue(objSubtDoc)
                            If valor IsNot Nothing AndAlso TypeOf valor Is Boolean Then
                                a_bln_entregasNegativas = CBool(valor)
                                isResultBoolean = True
                            End If
                        End If
                    End If

                    ' Ahora a_bln_entregasNegativas contiene el valor de la propiedad o campo, o False si no existe.
                End If
                ' RowDataBound fires during this bind and reads a_bln_entregasNegativas, so the
                ' flag must already be set.
                grd_entrega.DataSource = dtt_datos
                grd_entrega.DataBind()
                If grd_entrega.Rows.Count > 0 Then
                    ' The header label and the clear button are only set up when rows exist. An
                    ' empty grid disables accept instead.
                    CType(grd_entrega.HeaderRow.FindControl("lbl_entregar"), Label).Text = f_str_textoDesdeArchivoRecurso("res_nombreColumna", "entrega")
                    bti_limpiar.Visible = True
                    bti_limpiar.Text = f_str_textoDesdeArchivoRecurso("res_controles", "limpiar")
                    bti_aceptar.Enabled = True
                    lbl_mensaje.Text = ""
                Else
                    lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "grillaVacia")
                    bti_aceptar.Enabled = False
                End If
            Else
                ' Binding Nothing empties the grid for a location-tracking warehouse.
                grd_entrega.DataSource = Nothing
                grd_entrega.DataBind()
                lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "ajustaLocal")
                bti_aceptar.Enabled = False
            End If


            Dim int_indice As Integer = 1
            For Each dcl_columna As DataControlField In grd_entrega.Columns
                ' Hides only the last column, and only when no item had a location. bln_visible
                ' stays True in the location-tracking branch, so that column is hidden there as
                ' well.
                If int_indice = grd_entrega.Columns.Count And bln_visible Then
                    dcl_columna.Visible = False
                Else
                    dcl_columna.Visible = True
                End If
                int_indice = int_indice + 1
            Next

        End If

    End Sub

    Protected Sub bus_bodega_seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles bus_bodega.seleccionar
        ' Reloads the items and their stock for the newly chosen warehouse.
        s_cargarItems()
    End Sub

#End Region

    
    Protected Sub bti_aceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_aceptar.Click
        ' The over-delivery check runs only when the subtype flag was true. An empty or non-numeric
        ' box counts as 0, as in f_dtt_datosTabla, and decimals are compared as typed.
        If a_bln_entregasNegativas Then
            For Each grd_fila As GridViewRow In grd_entrega.Rows
                Dim obj_entrega As TextBox = grd_fila.FindControl("txt_entrega")
                Dim obj_ejecutado As Label = grd_fila.FindControl("lbl_ejecutado")
                Dim obj_cantidadPlaneado As Label = grd_fila.FindControl("lbl_cantidadPlaneado")
                'validaciones de entrega mayor
                If (IsNumeric(obj_entrega.Text) AndAlso CDec(obj_entrega.Text) > 0) Then
                    Dim sumaTotal As Decimal = CDec(obj_entrega.Text) + CDec(obj_ejecutado.Text)
                    If sumaTotal > CDec(obj_cantidadPlaneado.Text) Then
                        obj_entrega.CssClass &= " input-error"
                        Dim script As String = "document.getElementById('" + lbl_entregasNegativas.ClientID + "').style.display = 'block';"
                        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "HideLabel", script, True)
                        Return
                    End If
                End If
            Next
        End If

        lbl_mensaje.Text = ""

        If a_int_idRegistro <> 0 Then
            ' Takes or checks the document's in-use lock. A non-empty message means another user
            ' holds it, and nothing is saved.
            lbl_mensaje.Text = f_str_verificarUsuario()
            If lbl_mensaje.Text = "" Then
                Dim objDoc As New samm_datos.doc_documento_requisicion(a_int_idRegistro, f_int_usuarioActual)
                ' A requisition already in the CER state is rejected with the rqCerrada message.
                If objDoc.a_int_id_estadoTipoDocumento <> samm_logica.Documento.f_int_estadoDocumento("CER", eTipoDocumento.Requisicion, f_str_empresaActual("doc_estadoTipoDocumento")) Then

                    ' The delivery is posted from the grid table with the chosen output subtype,
                    ' warehouse, observations and receiving user. An empty return string means
                    ' success.
                    lbl_mensaje.Text = samm_logica.Documento.f_str_entregarRQ(a_int_idRegistro, bus_salida.ValorSeleccionado, _
                                    f_dtt_datosTabla(), bus_bodega.ValorSeleccionado, txt_observaciones.Text, "", f_int_usuarioActual, _
                                    f_str_empresaActual("doc_documento"), f_str_licencia(True), bus_usuario.ValorSeleccionado)
                    If lbl_mensaje.Text = "" Then
                        ' Raises the base accept event with command "entregar" and the record id,
                        ' so the host page can react.
                        MyBase.OnAceptar(New CommandEventArgs("entregar", a_int_idRegistro))

                    End If
                Else
                    lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas", "rqCerrada")
                End If

            End If

        End If
        ' Runs on every path that passes the over-delivery check, whether the save succeeded or
        ' not; it leaves alone a lock that another user holds.
        s_desasignar()

    End Sub

    ''' <summary>
    ''' Returns an empty string when the lock is free or already held by the current user; a free
    ''' lock is claimed and saved first. Otherwise it returns a message naming the user who holds
    ''' the lock.
    ''' </summary>
    Private Function f_str_verificarUsuario() As String
        Dim objDoc As New samm_datos.doc_documento(a_int_idRegistro, f_int_usuarioActual)

        If objDoc.a_int_id_usuario_enUso = 0 Then
            objDoc.a_int_id_usuario_enUso = f_int_usuarioActual
            objDoc.f_strActualizar(Nothing)
        ElseIf objDoc.a_int_id_usuario_enUso = f_int_usuarioActual Then
            lbl_mensaje.Text = ""
        Else
            Dim objUsu As New samm_datos.seg_usuario(objDoc.a_int_id_usuario_enUso, f_int_usuarioActual)
            lbl_mensaje.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas", "usuarioEnUso") & ": " & objUsu.a_str_nombre
        End If

        Return lbl_mensaje.Text
    End Function

    ''' <summary>
    ''' Writes 0 to the in-use user of the document when a record id is set and the current user holds it.
    ''' </summary>
    Public Sub s_desasignar()
        If a_int_idRegistro <> 0 Then
            Dim objDoc As New samm_datos.doc_documento(a_int_idRegistro, f_int_usuarioActual)
            If objDoc.a_int_id_usuario_enUso <> f_int_usuarioActual Then Return
            objDoc.a_int_id_usuario_enUso = 0
            objDoc.f_strActualizar(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the typed values from the grid's row controls instead of the data source, because
    ''' only the controls carry what the user typed.
    ''' </summary>
    Private Function f_dtt_datosTabla() As DataTable
        Dim dtt_datos As New DataTable
        dtt_datos.Columns.Add(New DataColumn("id", GetType(Integer)))
        dtt_datos.Columns.Add(New DataColumn("ejecutado", GetType(Decimal)))
        dtt_datos.Columns.Add(New DataColumn("entregar", GetType(Decimal)))
        dtt_datos.Columns.Add(New DataColumn("existencia", GetType(Decimal)))
        dtt_datos.Columns.Add(New DataColumn("saldo", GetType(Decimal)))
        Dim drw_registro As DataRow
        Dim obj_label As Label
        For Each grw_entrega As GridViewRow In grd_entrega.Rows
            drw_registro = dtt_datos.NewRow
            Dim txt_entregar As TextBox = CType(grw_entrega.FindControl("txt_entrega"), TextBox)
            ' Non-numeric or empty input is stored as 0. Numeric text is converted by the Decimal
            ' column.
            If IsNumeric(txt_entregar.Text) Then
                drw_registro("entregar") = txt_entregar.Text
            Else
                drw_registro("entregar") = 0
            End If

            obj_label = CType(grw_entrega.FindControl("lbl_id"), Label)
            ' Reads the item id from a label. The label must hold a number, or the typed Integer
            ' column rejects it.
            drw_registro("id") = obj_label.Text

            obj_label = CType(grw_entrega.FindControl("lbl_ejecutado"), Label)
            drw_registro("ejecutado") = obj_label.Text


            obj_label = CType(grw_entrega.FindControl("lbl_existencia"), Label)
            drw_registro("existencia") = obj_label.Text
            ' saldo is the stock left after this delivery. For example, existencia 10 and entregar
            ' 4 give 6, and a larger delivery gives a negative saldo.
            drw_registro("saldo") = CDbl(drw_registro("existencia")) - CDbl(drw_registro("entregar"))
            dtt_datos.Rows.Add(drw_registro)
        Next
        Return dtt_datos
    End Function

    Protected Sub grd_entrega_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grd_entrega.RowDataBound
        ' Verificar si la fila es una fila de datos
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Buscar el FilteredTextBoxExtender y el TextBox en la fila actual
            Dim teb_cantidades As AjaxControlToolkit.FilteredTextBoxExtender = e.Row.FindControl("ftb_entrega")
            Dim txt As TextBox = CType(e.Row.FindControl("txt_entrega"), TextBox)

            ' Lets the extender accept the current culture's currency decimal separator in
            ' addition to the characters configured in markup.
            teb_cantidades.ValidChars = Globalization.CultureInfo.CurrentCulture().NumberFormat.CurrencyDecimalSeparator
            If teb_cantidades.ValidChars = "," Then
                ' The extra keypress handler is attached only for cultures whose separator is a
                ' comma.
                txt.Attributes("onkeypress") = "javascript:return pulsaNumero(event,this.id,false,false,'" & Globalization.CultureInfo.CurrentCulture().NumberFormat.CurrencyDecimalSeparator & "');"
            End If
            ' Controlar permite entregas negativas
            If a_bln_entregasNegativas Then

                ' Buscar el label de cantidad ejecutada en la fila actual
                Dim lblEjecutado As Label = CType(e.Row.FindControl("lbl_ejecutado"), Label)

                ' Verificar si se encontró el label de la cantidad ejecutada
                ' Parsear cantidades
                Dim cantidadEjecutada As Double = 0
                If lblEjecutado IsNot Nothing Then
                    Double.TryParse(lblEjecutado.Text.Trim(), cantidadEjecutada)
                End If

                Dim lblRequisicion As Label = CType(e.Row.FindControl("lbl_cantidadPlaneado"), Label)
                Dim cantidadRequerida As Double = 0
                If lblEjecutado IsNot Nothing Then
                    Double.TryParse(lblRequisicion.Text.Trim(), cantidadRequerida)
                End If
                lbl_entregasNegativas.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "entregaNegativaMensaje")
                ' Buscar el TextBox de entrega y establecer el atributo oninput
                Dim txtEntrega As TextBox = CType(e.Row.FindControl("txt_entrega"), TextBox)
                If txtEntrega IsNot Nothing Then
                    ' Example: required 5 and executed 5 disable the box, because nothing remains
                    ' to deliver.
                    If (cantidadEjecutada >= cantidadRequerida) Then
                        txtEntrega.Enabled = False
                    End If
                    ' validarEntrega runs client-side on every keystroke with the required and
                    ' executed amounts and the warning label id. The numbers are written using the
                    ' server culture's formatting.
                    txtEntrega.Attributes("oninput") = "validarEntrega(this, '" & cantidadRequerida & "', '" & cantidadEjecutada & "', '" & lbl_entregasNegativas.ClientID & "');"
                End If
            End If

        End If
    End Sub
    Protected Sub grd_entrega_Sorting(sender As Object, e As GridViewSortEventArgs) Handles grd_entrega.Sorting
        ' Every sort click flips the direction, even when a different column is clicked, and then
        ' the grid is reloaded with the new key.
        If a_bln_ascendente Then
            a_bln_ascendente = False
        Else
            a_bln_ascendente = True
        End If
        a_str_campo = e.SortExpression
        s_cargarItems()
    End Sub

End Class
