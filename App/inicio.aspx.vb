''' <summary>
''' Start page. It stands in for the application's login, which is not part of this code: inicio.aspx?usuario=N
''' puts that seg_usuario's id, role, company and client or supplier third party into the session. It also hosts
''' components as the application's forms would: control=name loads name.ascx on every request, and on the first
''' one hands it parametro (s_establecerParametro) or id (s_enlazar); it shows each Aceptar event, and a tab for
''' every component opened in the session.
''' </summary>
Public Class inicio
    Inherits System.Web.UI.Page

    Protected WithEvents lbl_usuario, lbl_aceptar As Label
    Protected WithEvents plh_tabs, plh_componente As PlaceHolder
    Private m_cmp As samm_componentes.Componente

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If Request.QueryString("usuario") <> "" Then
            Dim obj_usuario As New capadatos.samm_datos.seg_usuario(CInt(Request.QueryString("usuario")), CInt(Request.QueryString("usuario")))
            Session("id_usuario") = obj_usuario.a_int_id
            Session("id_rol") = obj_usuario.a_int_id_rol
            Session("empresa") = obj_usuario.a_str_empresa
            Session("id_tercero") = obj_usuario.a_int_id_tercero
        End If
        lbl_usuario.Text = "Usuario " & Session("id_usuario")

        Dim str_control As String = Request.QueryString("control")
        If str_control = "" Then Return
        m_cmp = CType(LoadControl("~/" & str_control & ".ascx"), samm_componentes.Componente)
        m_cmp.ID = "cmp"
        AddHandler m_cmp.Aceptar, AddressOf s_aceptar
        plh_componente.Controls.Add(m_cmp)

        If Session("tabs") Is Nothing Then Session("tabs") = New List(Of String)
        Dim lst_tabs As List(Of String) = Session("tabs")
        If Not lst_tabs.Contains(str_control) Then lst_tabs.Add(str_control)
        Dim ctl_tabs As samm_controles.controles_general_tabsPersonalizados = LoadControl("~/tabsPersonalizados.ascx")
        plh_tabs.Controls.Add(ctl_tabs)
        For Each str_tab As String In lst_tabs
            ctl_tabs.s_crearControlTab(New LinkButton With {.Text = str_tab, .CommandArgument = str_tab, .OnClientClick = "location.href='inicio.aspx?control=" & str_tab & "';return false;"})
        Next
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If m_cmp Is Nothing OrElse IsPostBack Then Return
        If Request.QueryString("parametro") IsNot Nothing Then
            m_cmp.s_establecerParametro(Request.QueryString("parametro"))
        ElseIf Request.QueryString("id") IsNot Nothing Then
            m_cmp.s_enlazar(CInt(Request.QueryString("id")))
        End If
    End Sub

    Private Sub s_aceptar(ByVal sender As Object, ByVal e As CommandEventArgs)
        lbl_aceptar.Text = HttpUtility.HtmlEncode(e.CommandName & ": " & e.CommandArgument)
    End Sub

End Class
