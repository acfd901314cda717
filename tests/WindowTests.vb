' The windows: the page's buttons open them with its parameters; template, material and vendor search hand a pick back; apply to shop copies.
Public Class WindowTests
    ''' <summary>
    ''' The value ends with "InvenID=", so each use appends the inventory number, 1 or 2.
    ''' </summary>
    Private Const Pms As String = "&LangID=1&StaffID=2&StaffRoleID=1&InvenID="

    Private Shared Function SignedIn() As Site
        Dim s As New Site()
        s.SignIn("tester")
        Return s
    End Function

    Private Shared Function Picks(html As String) As String()
        ' Each pick('...') argument is HTML-decoded, because attribute text carries &amp;, and
        ' then prefixed with "Inventory/" so that GetPage can fetch it.
        Return Regex.Matches(html, "pick\('([^']*)'\)").Cast(Of Match).Select(Function(m) "Inventory/" & WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    Private Shared Function Opened(html As String, page As String) As String
        ' This returns the query string of the first window.open call for the page, with or
        ' without a "../Inventory/" prefix. It returns "" when there is no such call, which makes
        ' the Contains checks below fail.
        Return Regex.Match(html, "window\.open\(\s*'(?:\.\./Inventory/)?" & page & "\.aspx\?([^']*)'").Groups(1).Value
    End Function

    <Fact>
    Public Sub ButtonsOpenTheirWindowsWithTheTemplatesParameters()
        Dim id = Site.MakeTemplate(1, "W12", New Object() {10, 1, 1, 1, 85, 0, 0, 1})
        Dim url = Site.TemplateUrl(id), s = SignedIn()
        Dim html = s.GetPage(url)
        ' The material search opener is already on the first page; the other three show up only in
        ' the page that comes back from posting their button.
        Dim opens = {Opened(html, "SearchMaterials"), Opened(s.Post(url, html, "btnSeachDocument").Body, "SearchDocumentTemplate"),
            Opened(s.Post(url, html, "btnApplyToShop").Body, "DocumentTemplateApplyToShop"), Opened(s.Post(url, html, "", "btnSearchVendor", "...").Body, "SearchVendors")}
        Assert.All(opens, Sub(q) Assert.Contains("&DocumentID=" & id & "&DocumentShopID=1&", q))
        Assert.All(opens, Sub(q) Assert.Contains(Pms & "1", q))
        Assert.Contains("DocumentTemplate.aspx?a=0" & Pms & "1", s.Post(url, html, "btnBackToDocument").Location)
        ' This is the grid's Action=3 edit link, decoded because the href holds &amp;.
        Dim edit = "Inventory/" & WebUtility.HtmlDecode(Regex.Match(html, "href=""(DocumentTemplate\.aspx\?Action=3[^""]*)""").Groups(1).Value)
        Dim r = s.Post(edit, s.GetPage(edit), "btnCancelMaterial")
        Assert.Equal(302, r.Status)
        ' Cancelling the edit redirects back to the view page (Action=2) of the same template and
        ' inventory.
        Assert.Contains("DocumentTemplate.aspx?Action=2&DocumentID=" & id & "&DocumentShopID=1" & Pms & "1", r.Location)
    End Sub

    <Fact>
    Public Sub TemplateSearchListsTheInventorysTemplatesAndOpensThePicked()
        Dim id = Site.MakeTemplate(1, "W1"), s = SignedIn()
        ' Every entry listed for inventory 1 must point at shop 1.
        Dim listed = Picks(s.GetPage("Inventory/SearchDocumentTemplate.aspx?Action=2&RequestFormID=DocumentTemplate" & Pms & "1"))
        Assert.All(listed, Sub(p) Assert.Contains("&DocumentShopID=1&", p))
        ' Single fails unless exactly one entry opens the new template.
        Dim f = Site.FormValues(s.GetPage(listed.Single(Function(p) p.Contains("?Action=2&DocumentID=" & id & "&"))))
        Assert.Equal({CStr(id), "W1"}, {f("hdfDocumentID"), f("txtTemplateCode")})
    End Sub

    <Fact>
    Public Sub MaterialSearchFindsByTextAndThePickFillsTheEditRow()
        Dim id = Site.MakeTemplate(1, "W2"), s = SignedIn()
        Dim url = "Inventory/SearchMaterials.aspx?Action=2&RequestFormID=DocumentTemplate&DocumentID=" & id & "&DocumentShopID=1&DocumentTypeID=1" & Pms & "1&from=docTemplate"
        ' Single on the next line also requires the "Rice" search to return exactly one pick.
        Dim html = s.Post(url, s.GetPage(url), "", "txtSearch", "Rice", "btnSearch", "Search").Body
        Assert.Contains("Jasmine Rice", html)
        Assert.DoesNotContain("Chicken Breast", html)
        html = s.GetPage(Picks(html).Single())
        Assert.Equal("M002", Site.FormValues(html)("txtCode"))
        Assert.Matches("id=""lbMaterialName""[^>]*>Jasmine Rice<", html)
    End Sub

    <Fact>
    Public Sub VendorPickSelectsItsGroupAndVendor()
        Dim id = Site.MakeTemplate(1, "W3"), s = SignedIn()
        Dim html = s.GetPage("Inventory/SearchVendors.aspx?Action=2&RequestFormID=DocumentTemplate&DocumentID=" & id & "&DocumentShopID=1" & Pms & "1")
        ' Picking vendor 3 must select group 2 as well as the vendor.
        Dim f = Site.FormValues(s.GetPage(Picks(html).Single(Function(p) p.Contains("&vendorID=3&"))))
        Assert.Equal({"2", "3"}, {f("ddlVendorGroup"), f("ddlVendor")})
    End Sub

    <Fact>
    Public Sub ApplyToShopCopiesTheTemplateWithItsLines()
        ' Twelve hex characters keep the code unique, so the copy can be found by code alone.
        Dim code = Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim id = Site.MakeTemplate(1, code, New Object() {10, 1, 1, 10, 85, 50, 0, 1}, New Object() {20, 2, 4, 2, 1200, 0, 0, 2})
        Dim url = "Inventory/DocumentTemplateApplyToShop.aspx?Action=2&RequestFormID=DocumentTemplate&DocumentID=" & id & "&DocumentShopID=1&documentTypeid=0" & Pms & "1"
        Dim s = SignedIn(), html = s.GetPage(url)
        Dim box = Regex.Match(html, "<input[^>]*type=""checkbox""[^>]*>").Value
        ' Only the first checkbox is ticked. It is posted with its own value, or "on" when it has
        ' none, as a browser would send it.
        Assert.Contains("Branch 1", s.Post(url, html, "", Site.Attr(box, "name"), If(Site.Attr(box, "value"), "on"), "btnApply", "Apply").Body)
        Dim copy = CInt(Site.Scalar("SELECT TemplateID FROM documenttemplate WHERE TemplateShopID=2 AND TemplateCode=@p0", code))
        ' Each line becomes one "|"-joined string, ordered by TemplateDetailOrdering, so the two
        ' lists can be compared element by element.
        Dim lines = Function(t As Integer, shop As Integer) Site.Sql("SELECT TemplateDetailOrdering, MaterialID, UnitLargeID, Amount, PricePerUnit, DiscountAmount, VATType FROM documenttemplatedetail WHERE TemplateID=@p0 AND TemplateShopID=@p1 ORDER BY TemplateDetailOrdering", t, shop).
            Rows.Cast(Of Data.DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToList()
        Assert.Equal(2, lines(copy, 2).Count)
        ' The copy in shop 2 must match the original in shop 1 in every listed column, line by
        ' line.
        Assert.Equal(lines(id, 1), lines(copy, 2))
        ' Searching inventory 2 must offer the copy under DocumentShopID=2.
        Assert.Contains("?Action=2&DocumentID=" & copy & "&DocumentShopID=2&", String.Join(" ", Picks(s.GetPage("Inventory/SearchDocumentTemplate.aspx?Action=2" & Pms & "2"))))
    End Sub
End Class
