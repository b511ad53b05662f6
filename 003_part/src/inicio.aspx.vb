''' <summary>
''' Start page. It stands in for the application's login, which is not part of this code: inicio.aspx?usuario=N
''' puts that seg_usuario's id, role, company and client or supplier third party into the session.
''' </summary>
Public Class inicio
    Inherits System.Web.UI.Page

    Protected WithEvents lbl_usuario As Label

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.QueryString("usuario") <> "" Then
            Dim obj_usuario As New capadatos.samm_datos.seg_usuario(CInt(Request.QueryString("usuario")), CInt(Request.QueryString("usuario")))
            Session("id_usuario") = obj_usuario.a_int_id
            Session("id_rol") = obj_usuario.a_int_id_rol
            Session("empresa") = obj_usuario.a_str_empresa
            Session("id_tercero") = obj_usuario.a_int_id_tercero
        End If
        lbl_usuario.Text = "Usuario " & Session("id_usuario")
    End Sub

End Class
