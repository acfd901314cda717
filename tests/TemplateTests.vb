' Creating a template through the page (with its checks of code length and dates) and opening a saved one by Action.
Public Class TemplateTests
    <Fact>
    Public Sub CreatesTemplate()
        Dim s As New Site()
        s.SignIn("tester")
        ' The code is "C" plus 9 hex characters, 10 in all, and is fresh on every run so that
        ' repeated runs never match an earlier row; y fixes the from date as 5 March of this year
        ' and the to date as 20 November of next year.
        Dim code = "C" & Guid.NewGuid().ToString("N").Substring(0, 9), y = Date.Today.Year
        ' Document type, vendor group and vendor are posted one after another, each on the page
        ' returned by the post before, so every choice is made on the page that reflects the
        ' earlier ones.
        Dim html = s.Post(Site.PageUrl, s.GetPage(Site.PageUrl), "ddlDocumentType", "ddlDocumentType", "1").Body
        html = s.Post(Site.PageUrl, html, "ddlVendorGroup", "ddlVendorGroup", "1").Body
        html = s.Post(Site.PageUrl, html, "ddlVendor", "ddlVendor", "2").Body
        ' Picking vendor 2 sets the VAT type to 2. The create post below sends 1 instead, and the
        ' row check at the end expects DefaultTaxType 1, so the posted value is the one that is
        ' stored.
        Assert.Equal("2", Site.FormValues(html)("ddlvendorvattype"))
        Dim r = s.Post(Site.PageUrl, html, "btnCreateDocument", "txtTemplateCode", code, "txtTemplateName", "Meat order", "txtNote", "Fridays", "ddlvendorvattype", "1",
            "RdoFromDate_DdlDay", "5", "RdoFromDate_DdlMonth", "3", "RdoFromDate_DdlYear", CStr(y), "RdoToDate_DdlDay", "20", "RdoToDate_DdlMonth", "11", "RdoToDate_DdlYear", CStr(y + 1))
        Assert.Equal(302, r.Status)
        ' The 302 must lead to the view page (Action=2) for shop 1. The captured group is the new
        ' TemplateID, and it is empty when the URL has any other shape.
        Dim id = Regex.Match(r.Location, "DocumentTemplate\.aspx\?Action=2&DocumentID=(\d+)&DocumentShopID=1&").Groups(1).Value
        Assert.True(id <> "", r.Location)
        html = s.Follow(r).Body
        Dim form = Site.FormValues(html)
        Assert.Equal({code, "Meat order", "2"}, {form("txtTemplateCode"), form("txtTemplateName"), form("ddlVendor")})
        Assert.Matches("id=""lbDocumentStatus""[^>]*>Working<", html)
        ' This expects, in order, code, name, note, document type 1, vendor 2, tax type 1, the two
        ' ISO dates, InsertStaffID 2 and TemplateStatus 1.
        Assert.Equal(String.Join("|", code, "Meat order", "Fridays", 1, 2, 1, y & "-03-05", y + 1 & "-11-20", 2, 1),
            Site.Scalar("SELECT CONCAT_WS('|', TemplateCode, TemplateName, TemplateNote, DocumentTypeID, VendorID, DefaultTaxType, FromDate, ToDate, InsertStaffID, TemplateStatus) FROM documenttemplate WHERE TemplateID = @p0", id))
    End Sub

    <Theory>
    <InlineData(17, 5, 1, "!! The template code must have 6 characters. Please enter a new template code.")>
    <InlineData(17, 7, 1, "!! The template code is too long. Please enter a new template code.")>
    <InlineData(1, 10, 2, "!! Please check the from date and the to date again.")>
    Public Sub RefusesWrongCodeLengthOrImpossibleDate(docType As Integer, codeLength As Integer, month As Integer, message As String)
        Dim s As New Site()
        s.SignIn("tester")
        ' The code is bare hex with no prefix, so its length is exactly codeLength: 5 or 7 for
        ' type 17, which the first two rows show must be exactly 6, and 10 for type 1.
        Dim code = Guid.NewGuid().ToString("N").Substring(0, codeLength)
        Dim html = s.Post(Site.PageUrl, s.GetPage(Site.PageUrl), "ddlDocumentType", "ddlDocumentType", CStr(docType)).Body
        ' Only the from day and month are sent; in the third row they make 31 February.
        Dim r = s.Post(Site.PageUrl, html, "btnCreateDocument", "txtTemplateCode", code, "txtTemplateName", "Refused", "RdoFromDate_DdlDay", "31", "RdoFromDate_DdlMonth", CStr(month))
        ' A 200 rather than a 302 means the page came back with the alert instead of redirecting.
        Assert.Equal(200, r.Status)
        Assert.Contains("alert('" & message & "')", r.Body)
        ' A count of zero for the fresh code shows the refused post stored nothing.
        Assert.Equal(0L, CLng(Site.Scalar("SELECT COUNT(*) FROM documenttemplate WHERE TemplateCode = @p0", code)))
    End Sub

    <Theory>
    <InlineData(1, False)>
    <InlineData(2, False)>
    <InlineData(4, True)>
    Public Sub OpensSavedTemplate(action As Integer, hidden As Boolean)
        Dim s As New Site()
        s.SignIn("tester")
        Dim id = Site.MakeTemplate(17, "OPEN" & action, New Object() {10, 1, 1, 2, 0, 0, 0, 0}, New Object() {20, 3, 3, 50, 0, 0, 0, 0})
        Dim html = s.GetPage(Site.TemplateUrl(id, action))
        Assert.Equal("OPEN" & action, Site.FormValues(html)("txtTemplateCode"))
        ' M001 must come before M003, and M003's name must be HTML-encoded in its cell.
        Assert.Matches(">M001</a>.*>M003</a></td>\s*<td[^>]*>Paper Cup &lt;8 oz&gt;</td>", html)
        For Each part In {"xHeader", "xButton"}
            Dim tag = Regex.Match(html, "<div\b[^>]*\bid=""" & part & """[^>]*>").Value
            Assert.NotEqual("", tag)
            ' Attr can give Nothing when there is no style attribute, which counts as visible;
            ' only Action 4 must hide both divs.
            Assert.Equal(hidden, Regex.IsMatch(If(Site.Attr(tag, "style"), ""), "display:\s*none"))
        Next
    End Sub
End Class
