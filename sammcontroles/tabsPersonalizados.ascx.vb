' Adds a tab for a LinkButton to tblTabs through the inherited s_crearTab, passing the button's
' CommandArgument and Nothing.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class controles_general_tabsPersonalizados
    Inherits tabs

    Public Sub s_crearControlTab(ByVal p_control As LinkButton)
        MyBase.s_crearTab(tblTabs, p_control.CommandArgument, p_control, Nothing)
    End Sub

End Class
