' Stand-in for the shop system's sign-in service, which this project does not rebuild.
Imports System.Web.Security

Partial Public Class stubs_Login
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Posting back to the raw URL keeps the query string, ReturnUrl included, for the click
        ' handler.
        form1.Action = Request.RawUrl
        If Not IsPostBack And Request.QueryString("logout") = "1" Then
            FormsAuthentication.SignOut()
            lbStatus.Text = "Signed out"
        End If
    End Sub

    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogin.Click
        Dim name As String = txtUserName.Text.Trim()
        ' A blank name does nothing, and the page simply renders again.
        If name = "" Then Exit Sub
        If Request.QueryString("ReturnUrl") Is Nothing Then
            ' Without ReturnUrl, a non-persistent cookie is set and the user goes to the
            ' configured default page.
            FormsAuthentication.SetAuthCookie(name, False)
            Response.Redirect(FormsAuthentication.DefaultUrl)
        Else
            FormsAuthentication.RedirectFromLoginPage(name, False)
        End If
    End Sub
End Class
