' Opening the page: texts of the chosen language, lists from the database, today as the from date; no LangID -> sign out.
Public Class OpenPageTests
    <Theory>
    <InlineData(1, "DocumentTypeName", "Create Template|Template Code|From Date|Vendor Group")>
    <InlineData(2, "DocumentTypeNameThai", "สร้างเทมเพลท|รหัสเทมเพลท|ตั้งแต่วันที่|กลุ่มผู้จำหน่าย")>
    Public Sub ShowsTextsListsAndEmptyForm(langID As Integer, typeNameColumn As String, texts As String)
        Dim s As New Site()
        Assert.Equal(302, s.SignIn("tester").Status)
        ' Only LangID changes. Texts are checked after HTML decoding, since the Thai may come
        ' encoded.
        Dim html = s.GetPage(Site.PageUrl.Replace("LangID=1", "LangID=" & langID))
        Dim shown = WebUtility.HtmlDecode(html)
        For Each t In texts.Split("|"c)
            Assert.Contains(t, shown)
        Next
        ' The column is chosen by language, so every document type must be listed by its name in
        ' that language.
        Dim types = Site.Sql("SELECT " & typeNameColumn & " FROM documenttype")
        Assert.NotEmpty(types.Rows)
        For Each row As Data.DataRow In types.Rows
            Assert.Contains(">" & CStr(row(0)) & "</option>", shown)
        Next
        ' Only the groups of shop 1 are expected.
        Dim groups = Site.Sql("SELECT VendorGroupName FROM vendorgroup WHERE ShopID = 1")
        Assert.NotEmpty(groups.Rows)
        For Each row As Data.DataRow In groups.Rows
            Assert.Contains(">" & CStr(row(0)) & "</option>", shown)
        Next
        Dim form = Site.FormValues(html)
        Assert.Equal("0", form("ddlDocumentType"))
        ' The from date opens on today's day, month and year. The to date opens on -1, the first
        ' entry of each date list.
        Assert.Equal({Date.Today.Day, Date.Today.Month, Date.Today.Year, -1, -1, -1}.Select(Function(v) CStr(v)),
            {"RdoFromDate_DdlDay", "RdoFromDate_DdlMonth", "RdoFromDate_DdlYear", "RdoToDate_DdlDay", "RdoToDate_DdlMonth", "RdoToDate_DdlYear"}.Select(Function(n) form(n)))
    End Sub

    <Fact>
    Public Sub WithoutLangIDSignsOut()
        Dim s As New Site()
        s.SignIn("tester")
        ' Dropping "LangID=1&" leaves the rest of the query intact; the page then redirects to
        ' logout.aspx.
        Dim r = s.Fetch(Site.PageUrl.Replace("LangID=1&", ""))
        Assert.Equal(302, r.Status)
        Assert.EndsWith("logout.aspx", r.Location)
    End Sub
End Class
