Imports System.Web
Imports System.Text

Partial Public Class Inventory_SearchVendors
    Inherits Inventory_WindowPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ShowList() ' the Search button posts back with the text to search for
    End Sub

    Private Sub ShowList()
        ' Action, DocumentID and DocumentShopID are sent back unchanged so the template page
        ' reopens the same template. Each row then adds its group and vendor ids.
        Dim back As String = "DocumentTemplate.aspx?Action=" & Q("Action") & "&DocumentID=" & Q("DocumentID") & "&DocumentShopID=" & Q("DocumentShopID")
        Dim pms As String = PageParameters()
        ' The page lists the vendors of a group that belong to the group's shop.
        Dim dt As DataTable = objDB.List("SELECT g.VendorGroupID, g.VendorGroupName, v.VendorID, v.VendorCode, v.VendorName FROM vendors v " &
            "INNER JOIN vendorgroup g ON g.VendorGroupID=v.VendorGroupID AND g.ShopID=v.ShopID " &
            "WHERE g.VendorGroupName LIKE @p0 OR v.VendorCode LIKE @p0 OR v.VendorName LIKE @p0 ORDER BY g.VendorGroupName, v.VendorCode", objCnn, "%" & txtSearch.Text.Trim() & "%")
        ' The query has no shop filter, so matching vendors of every shop are listed, grouped by
        ' group name and then by vendor code.
        Dim sb As New StringBuilder("<table border=""1"" cellpadding=""3""><tr><th>Group</th><th>Code</th><th>Name</th></tr>")
        For Each dr As DataRow In dt.Rows
            ' Both ids go back so the template page can set the vendor group as well as the
            ' vendor.
            Dim url As String = back & "&vendorGroupID=" & dr("VendorGroupID") & "&vendorID=" & dr("VendorID") & pms
            sb.Append("<tr><td>" & HttpUtility.HtmlEncode(dr("VendorGroupName")) & "</td>")
            ' Only the vendor code is a link. Group and vendor names are HTML-encoded as plain
            ' cells.
            sb.Append("<td>" & PickLink(url, dr("VendorCode")) & "</td>")
            sb.Append("<td>" & HttpUtility.HtmlEncode(dr("VendorName")) & "</td></tr>")
        Next
        If dt.Rows.Count = 0 Then sb.Append("<tr><td colspan=""3"">No vendors found.</td></tr>")
        ltResult.Text = sb.Append("</table>").ToString()
    End Sub
End Class
