Imports System.Web
Imports System.Text

Partial Public Class Inventory_SearchMaterials
    Inherits Inventory_WindowPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ShowList() ' the Search button posts back with the text to search for
    End Sub

    Private Sub ShowList()
        ' The URL ends with "MaterialCode=" so each row only has to append its encoded code.
        ' selMaterial=1 goes back to the template page with it.
        Dim back As String = "DocumentTemplate.aspx?Action=" & Q("Action") & "&DocumentID=" & Q("DocumentID") & "&DocumentShopID=" & Q("DocumentShopID") & "&selMaterial=1&MaterialCode="
        Dim pms As String = PageParameters()
        ' DocumentTypeID is passed on only when the query string has it, so the picked link
        ' returns the same document type to the template page.
        If Request.QueryString("DocumentTypeID") IsNot Nothing Then pms &= "&DocumentTypeID=" & Q("DocumentTypeID")
        ' Document type 12 (prefinished production) takes only prefinished materials.
        Dim dt As DataTable = objDB.List("SELECT MaterialCode, MaterialName FROM materials WHERE (MaterialCode LIKE @p0 OR MaterialName LIKE @p0)" &
            If(Q("DocumentTypeID") = 12, " AND IsPrefinish=1", "") & " ORDER BY MaterialCode", objCnn, "%" & txtSearch.Text.Trim() & "%")
        Dim sb As New StringBuilder("<table border=""1"" cellpadding=""3""><tr><th>Code</th><th>Name</th></tr>")
        For Each dr As DataRow In dt.Rows
            ' UrlEncode leaves apostrophes as they are. They are replaced by %27 because PickLink
            ' puts the URL inside a single-quoted script string, which a bare apostrophe would
            ' end.
            Dim url As String = back & HttpUtility.UrlEncode(dr("MaterialCode")).Replace("'", "%27") & pms
            ' The code is the clickable text; the name in the next cell is HTML-encoded.
            sb.Append("<tr><td>" & PickLink(url, dr("MaterialCode")) & "</td>")
            sb.Append("<td>" & HttpUtility.HtmlEncode(dr("MaterialName")) & "</td></tr>")
        Next
        ' An empty result still gives a complete table, with one row spanning both columns.
        If dt.Rows.Count = 0 Then sb.Append("<tr><td colspan=""2"">No materials found.</td></tr>")
        ltResult.Text = sb.Append("</table>").ToString()
    End Sub
End Class
