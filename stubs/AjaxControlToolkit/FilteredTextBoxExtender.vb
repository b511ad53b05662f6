' Stand-in for AjaxControlToolkit's FilteredTextBoxExtender (the package registry does not serve AjaxControlToolkit):
' the members that this application calls. In the browser it lets the target text box take only digits and ValidChars.
Imports System.Web
Imports System.Web.UI

Public Class FilteredTextBoxExtender
    Inherits Control

    Public Property ValidChars As String = ""
    Public Property TargetControlID As String

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim str_id As String = NamingContainer.FindControl(TargetControlID).ClientID
        writer.Write("<script>document.getElementById('" & str_id & "').addEventListener('keypress',function(e){" &
            "if(e.key.length==1&&('0123456789'+'" & HttpUtility.JavaScriptStringEncode(ValidChars) & "').indexOf(e.key)<0)e.preventDefault();});</script>")
    End Sub
End Class
