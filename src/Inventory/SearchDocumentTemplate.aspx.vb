Imports System.Web
Imports System.Text
Imports ClsWebInventory

Partial Public Class Inventory_SearchDocumentTemplate
    Inherits Inventory_WindowPage

    ''' <summary>
    ''' Set from the query string on each load, and used for the status and document type texts.
    ''' </summary>
    Private langID As Integer = 1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        langID = Q("LangID")
        ' On the first request txtSearch is empty, so the pattern is "%%" and every template of
        ' the inventory is listed.
        ShowList() ' the Search button posts back with the text to search for
    End Sub

    Private Sub ShowList()
        ' These parameters are appended to each link so the opened template page gets the same
        ' language, staff, role and inventory.
        Dim pms As String = PageParameters()
        Dim status As List(Of ListItem_Data) = Documents.Status(langID)
        ' @p0 limits the list to the current inventory's templates, @p1 matches code or name, and
        ' @p2 picks the Thai type name when it is 2. The LEFT JOIN with IFNULL shows '' for a
        ' template whose document type row is missing. A % or _ typed in the search acts as a LIKE
        ' wildcard.
        Dim dt As DataTable = objDB.List("SELECT t.TemplateID, t.TemplateShopID, t.TemplateCode, t.TemplateName, t.TemplateStatus, " &
            "IFNULL(IF(@p2=2, d.DocumentTypeNameThai, d.DocumentTypeName), '') AS TypeName FROM documenttemplate t " &
            "LEFT JOIN documenttype d ON d.DocumentTypeID=t.DocumentTypeID WHERE t.TemplateShopID=@p0 AND (t.TemplateCode LIKE @p1 OR t.TemplateName LIKE @p1) " &
            "ORDER BY t.TemplateCode, t.TemplateID", objCnn, Q("InvenID"), "%" & txtSearch.Text.Trim() & "%", langID)
        Dim sb As New StringBuilder("<table border=""1"" cellpadding=""3""><tr><th>Code</th><th>Name</th><th>Document type</th><th>Status</th></tr>")
        For Each dr As DataRow In dt.Rows
            ' The link carries both TemplateID and TemplateShopID, because templates are
            ' identified by the pair.
            Dim url As String = "DocumentTemplate.aspx?Action=2&DocumentID=" & dr("TemplateID") & "&DocumentShopID=" & dr("TemplateShopID") & pms
            ' Finds the status text by value. A TemplateStatus other than 1 or 99 finds nothing
            ' and leaves the cell empty.
            Dim st As ListItem_Data = status.Find(Function(s) s.Value = CInt(dr("TemplateStatus")))
            ' An empty code is shown as "-" so the link still has text to click. PickLink
            ' HTML-encodes the text.
            sb.Append("<tr><td>" & PickLink(url, If(dr("TemplateCode") = "", "-", dr("TemplateCode"))) & "</td>")
            sb.Append("<td>" & HttpUtility.HtmlEncode(dr("TemplateName")) & "</td><td>" & HttpUtility.HtmlEncode(dr("TypeName")) & "</td><td>" & If(st Is Nothing, "", st.Text) & "</td></tr>")
        Next
        If dt.Rows.Count = 0 Then sb.Append("<tr><td colspan=""4"">No templates found.</td></tr>")
        ' The finished table goes into the literal in one assignment, replacing any earlier
        ' result.
        ltResult.Text = sb.Append("</table>").ToString()
    End Sub
End Class
