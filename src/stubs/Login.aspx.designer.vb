' Stand-in for the shop system's sign-in service, which this project does not rebuild.
Partial Public Class stubs_Login
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lbStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUserName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnLogin As Global.System.Web.UI.WebControls.Button
End Class
