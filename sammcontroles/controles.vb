Imports capadatos.samm_datos

''' <summary>
''' Finder: a list of the rows of a table's view (a_str_tabla; cat_catalogo.equipo reads v_cat_catalogo_equipo),
''' shown by the table's own column (gen_bodega: bodega), limited by a_str_filtros and a_str_filtroTemporal.
''' Picking a row raises seleccionar; ValorSeleccionado holds its id (0: none).
''' </summary>
Public Class controles_busquedaAvanzada
    Inherits CompositeControl

    Public Event seleccionar As EventHandler
    Public Property a_str_tabla As String
    Public Property a_str_filtros As String
    Public Property a_str_filtroTemporal As String
    Private ReadOnly m_drp As New DropDownList With {.ID = "drp", .AutoPostBack = True}

    Public Property ValorSeleccionado As Integer
        Get
            Return CInt(ViewState("ValorSeleccionado"))
        End Get
        Set(ByVal value As Integer)
            ViewState("ValorSeleccionado") = value
            EnsureChildControls()
            If m_drp.Items.FindByValue(value) IsNot Nothing Then m_drp.SelectedValue = value
        End Set
    End Property

    Public Property a_bol_deshabilitar As Boolean
        Get
            EnsureChildControls()
            Return Not m_drp.Enabled
        End Get
        Set(ByVal value As Boolean)
            EnsureChildControls()
            m_drp.Enabled = Not value
        End Set
    End Property

    Protected Overrides Sub CreateChildControls()
        AddHandler m_drp.SelectedIndexChanged, AddressOf s_seleccionar
        Controls.Add(m_drp)
    End Sub

    Public Sub s_enlazar()
        EnsureChildControls()
        Dim str_vista As String = a_str_tabla.Replace(".", "_")
        Dim str_campo As String = a_str_tabla.Split("."c)(0).Substring(a_str_tabla.IndexOf("_") + 1)
        Dim str_filtro As String = String.Join(" and ", {"active=1", a_str_filtros, a_str_filtroTemporal}.Where(Function(str) str <> ""))
        m_drp.DataSource = registroBase.f_dtt_vista(str_vista, str_filtro, str_campo, "id," & str_campo & " as texto", samm_web.web.f_str_empresaActual(str_vista))
        m_drp.DataTextField = "texto"
        m_drp.DataValueField = "id"
        m_drp.DataBind()
        m_drp.Items.Insert(0, New ListItem("", "0"))
        ValorSeleccionado = ValorSeleccionado
    End Sub

    Private Sub s_seleccionar(ByVal sender As Object, ByVal e As EventArgs)
        ViewState("ValorSeleccionado") = CInt(m_drp.SelectedValue)
        RaiseEvent seleccionar(Me, e)
    End Sub
End Class

''' <summary>A grid that shows a table's columns, with a select button on each row when asked.</summary>
Public Class controles_grilla
    Inherits GridView

    Public Sub s_enlazar(ByVal p_dtt As DataTable, ByVal p_bol_seleccionar As Boolean)
        AutoGenerateSelectButton = p_bol_seleccionar
        DataSource = p_dtt
        DataBind()
    End Sub
End Class

''' <summary>A date typed in a text box: Texto as typed, FechaSeleccionada read from it.</summary>
Public Class controles_general_fechaAvanzada
    Inherits CompositeControl

    Private ReadOnly m_txt As New TextBox With {.ID = "txt"}

    Protected Overrides Sub CreateChildControls()
        Controls.Add(m_txt)
    End Sub

    Public ReadOnly Property Texto As String
        Get
            EnsureChildControls()
            Return m_txt.Text
        End Get
    End Property

    Public ReadOnly Property FechaSeleccionada As Date
        Get
            Return Date.Parse(Texto)
        End Get
    End Property
End Class

''' <summary>Base of the tab strips: each tab is a cell of the strip's first row, keyed by the tab's name.</summary>
Public Class tabs
    Inherits UserControl

    Protected Sub s_crearTab(ByVal p_tbl As HtmlTable, ByVal p_str_clave As String, ByVal p_ctl As Control, ByVal p_ctl_extra As Control)
        If p_tbl.Rows.Count = 0 Then p_tbl.Rows.Add(New HtmlTableRow)
        Dim cel As New HtmlTableCell With {.ID = "tab_" & p_str_clave}
        cel.Controls.Add(p_ctl)
        If p_ctl_extra IsNot Nothing Then cel.Controls.Add(p_ctl_extra)
        p_tbl.Rows(0).Cells.Add(cel)
    End Sub
End Class

Namespace Global.controles
    ''' <summary>The application's image button; its Click carries ImageClickEventArgs.</summary>
    Public Class BotonImagen
        Inherits ImageButton
    End Class
End Namespace
