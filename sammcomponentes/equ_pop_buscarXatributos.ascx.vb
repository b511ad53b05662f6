' Provides an attribute-based equipment search inside a popup. When a parameter arrives, lookups
' for brand, family, equipment model and attribute section are set up, and choosing a model or
' section reloads the grid of searchable attributes, with an option dropdown in each row. On
' accept, s_capturaFiltro reads brand, family and every attribute row, and turns the attribute
' inputs into one condition run against equipment attribute records. It then folds the matching
' equipment ids into a SQL-style filter. The filter, a readable description and the combine
' checkbox state go to the host through OnAceptar; when no filter results, a message is shown
' instead.
Imports System.Web.UI.WebControls
Imports capadatos
Imports capadatos.samm_datos
Partial Class controles_equ_pop_buscarXatributos
    Inherits Componente

    ''' <summary>
    ''' Each lookup is given its table name before s_enlazar is called on it; the checkbox caption
    ''' is read from the labels resource file.
    ''' </summary>
    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        ' este código es para que permita enviar parámetros al componente
        MyBase.s_establecerParametro(p_str)
        'asignar tablas a los buscadores
        busFamilia.a_str_tabla = "gen_familia"
        busFamilia.s_enlazar()
        busMarca.a_str_tabla = "cat_marca"
        busMarca.s_enlazar()
        bus_modeloEquipo.a_str_tabla = "cat_catalogo.equipo"
        bus_modeloEquipo.s_enlazar()
        bus_seccion.a_str_tabla = "cat_seccionAtributo"
        bus_seccion.s_enlazar()
        chb_combinarBusquedaFormulario.Text = samm_web.web.f_str_textoDesdeArchivoRecurso("res_etiquetas_doc", "combinarBusquedaFormulario")
    End Sub
    Public Sub s_enlazarAtributos()
        ' obtiene atributos, 
        '   según los filtros seleccionados (modelo y sección), 
        '   y los muestra en el grid, 
        '   incluyendo un dropdown con sus opciones
        Dim lbl_atributo As Label
        Dim str_empresa As String
        Dim drp_opciones As DropDownList
        Dim dtt_opcionAtributos As DataTable
        Dim dtv_opcionAtributos As DataView
        Dim gvr_fila As GridViewRow
        Dim dtt_atributos As DataTable
        Dim str_filtro As String


        ' Starts as an empty table, so when neither model nor section is chosen the grid is bound
        ' to no rows and any earlier attributes are cleared.
        dtt_atributos = New DataTable
        str_filtro = String.Empty

        'determinar si hay un modelo seleccionado
        If bus_modeloEquipo.ValorSeleccionado > 0 Then
            ' Each filter piece ends in "and", so the fixed conditions appended below always
            ' follow a connector; e.g. model 5 and section 2 give "[id_catalogo.equipo]=5 and
            ' cat_atributo_id_seccionAtributo = 2 and cat_atributo_resaltado=1 ...".
            str_filtro = "[id_catalogo.equipo]=" & Me.bus_modeloEquipo.ValorSeleccionado & " and "
        End If
        If bus_seccion.ValorSeleccionado > 0 Then
            str_filtro = str_filtro & " cat_atributo_id_seccionAtributo = " & bus_seccion.ValorSeleccionado & " and"
        End If


        ' Only highlighted, non-variable, active attributes that are not of the file type are
        ' listed, one row per distinct attribute id with its type and name.
        If str_filtro <> String.Empty Then
            'obtener los atributos de la vista para el modelo dado
            dtt_atributos = samm_datos.cat_catalogo_equipo_atributo.f_dttcat_catalogo_equipo_atributos(str_filtro & " cat_atributo_resaltado=1 and cat_atributo_esVariable=0 and [cat_atributo_id_tipoAtributo]<>" & samm_datos.cat_tipoAtributo.enumTipoAtributo.Archivo & _
                            " and active = 1", "", "distinct id_atributo as 'id',[cat_atributo_id_tipoAtributo] as 'id_tipoAtributo',cat_atributo_atributo as 'atributo'", samm_web.web.f_str_empresaActual("cat_catalogo_equipo_atributo"))

            'enlazar grid con atributos
            grvAtributos.DataSource = dtt_atributos
            grvAtributos.DataBind()
        Else
            grvAtributos.DataSource = dtt_atributos
            grvAtributos.DataBind()
        End If

        'enlazar los dropdowns
        'obtener todas las opciones de atributo
        str_empresa = samm_web.web.f_str_empresaActual("equ_opcionAtributo")
        ' All option rows for the company are fetched once and then narrowed per grid row through
        ' the DataView, instead of one query per attribute.
        dtt_opcionAtributos = samm_datos.equ_opcionAtributo.f_dttequ_opcionAtributos("", "", "id,id_atributo,opcionAtributo as opcion", str_empresa)
        dtv_opcionAtributos = New DataView(dtt_opcionAtributos, "", "", DataViewRowState.CurrentRows)
        'enlazar los dropdowns
        For Each gvr_fila In Me.grvAtributos.Rows
            'obtener la celda del valor
            lbl_atributo = gvr_fila.FindControl("lbl")
            'obtener el dropdown para enlazarle las opciones
            drp_opciones = gvr_fila.FindControl("drp")

            ' The label "lbl" carries the attribute id, so each dropdown receives only that
            ' attribute's options; an attribute with no options gets just the placeholder.
            dtv_opcionAtributos.RowFilter = "id_atributo=" & CInt(lbl_atributo.Text)
            drp_opciones.DataSource = dtv_opcionAtributos.ToTable()
            drp_opciones.DataTextField = "opcion"
            drp_opciones.DataValueField = "id"
            drp_opciones.DataBind()
            ' The placeholder has value "0", which s_capturaFiltro treats as no option chosen.
            drp_opciones.Items.Insert(0, New ListItem(Resources.res_controles.seleccione, "0"))
            drp_opciones.SelectedValue = "0"

        Next
    End Sub
    Protected Sub btiAceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btiAceptar.Click
        s_capturaFiltro()
    End Sub
    ''' <summary>
    ''' Three strings grow in parallel: str_filtro with pieces each starting with "and",
    ''' str_and_texto with comma-led pieces for the readable description, and str_and_texto_or with
    ''' attribute conditions each starting with " or" or " and". Their leading connectors are cut
    ''' off at the end with Substring.
    ''' </summary>
    Public Sub s_capturaFiltro()
        Dim drp_atributoOpcion As DropDownList
        Dim fec_valorDesde As samm_controles.controles_general_fechaAvanzada
        Dim fec_valorHasta As samm_controles.controles_general_fechaAvanzada
        Dim lbl_tipoAtributo As Label
        Dim lbl_atributo As Label
        Dim dtw_atributo As cat_atributo
        Dim str_filtro As String = ""
        Dim str_and_texto As String = ""
        Dim str_and_texto_or As String = ""
        Dim txt_valorDesde As TextBox
        Dim txt_valorHasta As TextBox
        Dim dtw_familia As gen_familia
        Dim str_id_equipos As String
        Dim dtr_fila As DataRow
        Dim dtt_equipos As DataTable


        'obtener marca
        If busMarca.ValorSeleccionado > 0 Then
            str_filtro = str_filtro & "and [cat_catalogo.equipo_id_marca]=" & busMarca.ValorSeleccionado
            str_and_texto = "," & Resources.res_metadata.cat_marca_marca & " = " & New samm_datos.cat_marca(busMarca.ValorSeleccionado, samm_web.web.f_int_usuarioActual).a_str_marca
        End If

        'obtener familia seleccionada    
        If busFamilia.ValorSeleccionado > 0 Then
            dtw_familia = New gen_familia(busFamilia.ValorSeleccionado, samm_web.web.f_int_usuarioActual)
            ' Matches every active family whose code starts with the selected family's code, so a
            ' family code "01" also takes in "0102" and "0105".
            str_filtro = str_filtro & "and [cat_catalogo_equipo_id_familia]  in (select id from gen_familia where familia_codigo like '" & dtw_familia.a_str_familia_codigo & "%' and active=1)"
            str_and_texto = str_and_texto & "," & Resources.res_metadata.gen_familia_familia & " " & Resources.res_etiquetas.contiene & " '" & dtw_familia.a_str_familia_codigo & "'"
        End If

        'obtener los atributos del grid
        str_id_equipos = ""
        str_and_texto_or = ""

        ' Attribute conditions are joined with OR, so an equipment matching any single condition
        ' is returned; a lower and an upper bound of one attribute are joined with AND.
        For Each gvr_fila As GridViewRow In grvAtributos.Rows
            ' lbl_1 holds the attribute type id, which picks the branch and so which input
            ' controls are read from the row.
            lbl_tipoAtributo = CType(gvr_fila.FindControl("lbl_1"), Label)
            lbl_atributo = CType(gvr_fila.FindControl("lbl"), Label)
            Select Case lbl_tipoAtributo.Text

                Case samm_datos.cat_tipoAtributo.enumTipoAtributo.Fecha 'fechas
                    fec_valorDesde = CType(gvr_fila.FindControl("fec_desde"), samm_controles.controles_general_fechaAvanzada)
                    fec_valorHasta = CType(gvr_fila.FindControl("fec_hasta"), samm_controles.controles_general_fechaAvanzada)
                    'tomo el valor de la fecha desde
                    If fec_valorDesde.Texto <> "" Then
                        ' The date bound is compared with the stored value as a quoted literal.
                        str_and_texto_or = str_and_texto_or & " or (id_atributo= " & CInt(lbl_atributo.Text) & " and equipoAtributo>='" & fec_valorDesde.FechaSeleccionada & "')"
                        dtw_atributo = New samm_datos.cat_atributo(lbl_atributo.Text, samm_web.web.f_int_usuarioActual)
                        str_and_texto = str_and_texto & "," & dtw_atributo.a_str_atributo & " > " & fec_valorDesde.FechaSeleccionada
                    End If

                    'tomo el valor de la fecha hasta
                    If fec_valorHasta.Texto <> "" Then
                        ' When both bounds are given, the upper bound joins with " and", giving
                        ' "(… >= from) and (… <= to)"; on its own it starts with " or" like any
                        ' new condition.
                        str_and_texto_or = str_and_texto_or & If(fec_valorDesde.Texto <> "", " and", " or") & " (id_atributo= " & CInt(lbl_atributo.Text) & " and equipoAtributo<='" & fec_valorHasta.FechaSeleccionada & "')"
                        dtw_atributo = New samm_datos.cat_atributo(lbl_atributo.Text, samm_web.web.f_int_usuarioActual)
                        str_and_texto = str_and_texto & "," & dtw_atributo.a_str_atributo & " < " & fec_valorHasta.FechaSeleccionada

                    End If

                Case samm_datos.cat_tipoAtributo.enumTipoAtributo.Opcion, samm_datos.cat_tipoAtributo.enumTipoAtributo.criticidad, samm_datos.cat_tipoAtributo.enumTipoAtributo.OpcionMultiple 'combos
                    drp_atributoOpcion = CType(gvr_fila.FindControl("drp"), DropDownList)
                    ' A value of 0 is the placeholder, so rows left on it add no condition.
                    If drp_atributoOpcion.SelectedValue > 0 Then
                        str_and_texto_or = str_and_texto_or & " or (id_atributo= " & CInt(lbl_atributo.Text) & " and id_opcionAtributo='" & CInt(drp_atributoOpcion.SelectedValue) & "')"
                        dtw_atributo = New samm_datos.cat_atributo(lbl_atributo.Text, samm_web.web.f_int_usuarioActual)
                        str_and_texto = str_and_texto & "," & dtw_atributo.a_str_atributo & " = " & drp_atributoOpcion.SelectedValue
                    End If


                Case samm_datos.cat_tipoAtributo.enumTipoAtributo.Entero 'enteros
                    txt_valorDesde = CType(gvr_fila.FindControl("txt_valor_desde"), TextBox)
                    txt_valorHasta = CType(gvr_fila.FindControl("txt_valor_hasta"), TextBox)

                    If txt_valorDesde.Text <> "" AndAlso IsNumeric(txt_valorDesde.Text) Then
                        ' The stored value is cast to int in the query, and the bound is written
                        ' with the invariant culture, so a typed 12 becomes ">=12" regardless of
                        ' the server's decimal separator; non-numeric text adds no condition.
                        str_and_texto_or = str_and_texto_or & " or (id_atributo= " & CInt(lbl_atributo.Text) & " and cast(equipoAtributo as int)>=" & CDbl(txt_valorDesde.Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
                        dtw_atributo = New samm_datos.cat_atributo(lbl_atributo.Text, samm_web.web.f_int_usuarioActual)
                        str_and_texto = str_and_texto & "," & dtw_atributo.a_str_atributo & " > " & txt_valorDesde.Text

                    End If

                    If txt_valorHasta.Text <> "" AndAlso IsNumeric(txt_valorHasta.Text) Then
                        str_and_texto_or = str_and_texto_or & If(txt_valorDesde.Text <> "" AndAlso IsNumeric(txt_valorDesde.Text), " and", " or") & " ( id_atributo= " & CInt(lbl_atributo.Text) & " and cast(equipoAtributo as int)<=" & CDbl(txt_valorHasta.Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
                        dtw_atributo = New samm_datos.cat_atributo(lbl_atributo.Text, samm_web.web.f_int_usuarioActual)
                        str_and_texto = str_and_texto & "," & dtw_atributo.a_str_atributo & " < " & txt_valorHasta.Text

                    End If
                Case samm_datos.cat_tipoAtributo.enumTipoAtributo.Numerico, samm_datos.cat_tipoAtributo.enumTipoAtributo.Decimal 'texto
                    txt_valorDesde = CType(gvr_fila.FindControl("txt_texto"), TextBox)
                    If txt_valorDesde.Text <> "" Then
                        ' Numeric and decimal attributes are searched as text containing the typed
                        ' value, with single quotes doubled inside the literal.
                        str_and_texto_or = str_and_texto_or & " or (id_atributo= " & CInt(lbl_atributo.Text) & " and equipoAtributo like '%" & txt_valorDesde.Text.Replace("'", "''") & "%')"
                        dtw_atributo = New samm_datos.cat_atributo(lbl_atributo.Text, samm_web.web.f_int_usuarioActual)
                        str_and_texto = str_and_texto & "," & dtw_atributo.a_str_atributo & " " & Resources.res_etiquetas.contiene & " '" & txt_valorDesde.Text & "'"
                    End If
            End Select
        Next

        'buscar los id que cumplan las condiciones de atributos
        If str_and_texto_or = "" Then
            dtt_equipos = New DataTable
        Else
            ' Substring(3) drops the leading " or" of the first condition; every returned row adds
            ' its id_equipo to a comma-led list.
            dtt_equipos = samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos(str_and_texto_or.Substring(3), "", "id_equipo", samm_web.web.f_str_empresaActual("equ_equipoAtributo"))

            For Each dtr_fila In dtt_equipos.Rows
                str_id_equipos = str_id_equipos & "," & dtr_fila("id_equipo")
            Next
        End If

        'agregar al str_filtro los equipos que cumplen las condiciones de atributos
        If str_id_equipos <> "" Then
            ' e.g. rows for equipment 3 and 7 give ",3,7", which is appended as "and id in (3,7)".
            str_filtro = str_filtro & "and id in (" & str_id_equipos.Substring(1) & ")"
        ElseIf str_and_texto_or <> "" Then
            ' Attribute conditions that matched nothing empty the whole filter, so brand or family
            ' alone does not produce results and the message below is shown.
            str_filtro = ""
        End If

        'si hay filtro en el formulario
        If str_filtro <> "" Then
            ' Substring(4) strips the leading "and " of the first piece; the command argument is
            ' filter, description and checkbox state joined by "@", e.g.
            ' "[cat_catalogo.equipo_id_marca]=4@…@True".
            str_filtro = str_filtro.Substring(4)
            OnAceptar(New System.Web.UI.WebControls.CommandEventArgs("filtroAvanzado", str_filtro & "@" & str_and_texto.Substring(1) & "@" & chb_combinarBusquedaFormulario.Checked))
        Else
            ' Reached when neither brand, family nor any matching equipment produced a condition, or
            ' when the attribute conditions match no equipment.
            lbl_mensaje.Text = "No se encontro resultados del filtro"
        End If


    End Sub
    ''' <summary>
    ''' Picking a model rebuilds the attribute grid, which resets every option dropdown to its
    ''' placeholder and discards values typed in the rows.
    ''' </summary>
    Protected Sub bus_modeloEquipo_seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles bus_modeloEquipo.seleccionar
        s_enlazarAtributos()
    End Sub
    ''' <summary>
    ''' A section choice rebuilds the grid the same way, still narrowed by any selected model.
    ''' </summary>
    Protected Sub bus_seccion_seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles bus_seccion.seleccionar
        s_enlazarAtributos()
    End Sub
End Class
