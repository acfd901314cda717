Imports System.Web
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

' What the windows that the page opens share: the sign-in check, the connection and the page's parameters.
Public Class Inventory_WindowPage
    Inherits System.Web.UI.Page

    Protected objDB As New CDBUtil()
    Protected objCnn As New MySqlConnection

    Protected Sub Window_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not User.Identity.IsAuthenticated Or Not IsNumeric(Request.QueryString("LangID")) Then
            Response.Redirect("../logout.aspx")
        End If
        objCnn = objDB.EstablishConnection()
    End Sub

    Protected Function Q(ByVal name As String) As Integer
        Return CInt(Val(Request.QueryString(name)))
    End Function

    ' LangID, StaffID, StaffRoleID and InvenID, as the page hands them on.
    Protected Function PageParameters() As String
        Return "&LangID=" & Q("LangID") & "&StaffID=" & Q("StaffID") & "&StaffRoleID=" & Q("StaffRoleID") & "&InvenID=" & Q("InvenID")
    End Function

    ' A link that sends the opener to url and closes the window.
    Protected Function PickLink(ByVal url As String, ByVal text As String) As String
        Return "<a href=""#"" onclick=""pick('" & url & "');return false;"">" & HttpUtility.HtmlEncode(text) & "</a>"
    End Function

    Protected Sub Window_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub
End Class
