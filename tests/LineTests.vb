' Lines in the edit row of an open template: look a material up, add one (quantity only or priced, at the chosen position), edit, delete.
Public Class LineTests
    ''' <summary>
    ''' Typing a code posts back with txtCode as the event target, which fills the name, units,
    ''' amount and price.
    ''' </summary>
    Private Shared Function LookUp(s As Site, url As String, code As String) As String
        Return s.Post(url, s.GetPage(url), "txtCode", "txtCode", code).Body
    End Function

    Private Shared Function Lines(id As Integer) As Data.DataRow()
        ' Columns come back as detail ID, code, unit, amount, price, discount amount, discount
        ' percent and VAT type, sorted by line order and then by ID.
        Return Site.Sql("SELECT d.TemplateDetailID, m.MaterialCode, d.UnitLargeID, d.Amount, d.PricePerUnit, d.DiscountAmount, d.DiscountPercent, d.VATType FROM documenttemplatedetail d " &
            "JOIN materials m ON m.MaterialID = d.MaterialID WHERE d.TemplateID = @p0 ORDER BY d.TemplateDetailOrdering, d.TemplateDetailID", id).Rows.Cast(Of Data.DataRow)().ToArray()
    End Function

    Private Shared Function Button(html As String, id As String) As String
        Return Regex.Match(html, "<button\b[^>]*\bid=""" & id & """[^>]*>").Value
    End Function

    <Fact>
    Public Sub LooksUpMaterialByCode()
        Dim s As New Site(), url = Site.TemplateUrl(Site.MakeTemplate(1, "LOOKUP"))
        s.SignIn("tester")
        Dim html = LookUp(s, url, "M001")
        Dim form = Site.FormValues(html)
        Assert.Matches("id=""lbMaterialName""[^>]*>Chicken Breast<", html)
        ' M001 offers Kg (1) then Box (2), with Kg chosen and an amount of 5.00 and a price of
        ' 85.00 prefilled.
        Assert.Matches("<select[^>]*name=""ddlUnit""[^>]*>\s*<option[^>]*value=""1"">Kg</option>\s*<option[^>]*value=""2"">Box</option>", html)
        Assert.Equal({"5.00", "1", "85.00"}, {form("txtAmount"), form("ddlUnit"), form("txtPricePerUnit")})
        Assert.Null(Site.Attr(Button(html, "btnSaveMaterial"), "disabled"))
        ' An unknown code shows "No Data" and disables saving.
        html = LookUp(s, url, "NOPE99")
        Assert.Matches("id=""lbMaterialName""[^>]*>No Data<", html)
        Assert.NotNull(Site.Attr(Button(html, "btnSaveMaterial"), "disabled"))
    End Sub

    ''' <summary>
    ''' Both cases post discount 10, discount type 2 and VAT 1. Type 17 stores price, discount and
    ''' VAT as 0 and shows only amount and unit. Type 1 keeps price 85, a 10 percent discount and
    ''' VAT 1, and also shows the price.
    ''' </summary>
    <Theory>
    <InlineData(17, 0, 0, 0, "3.00|Kg")>
    <InlineData(1, 85, 10, 1, "3.00|85.00|Kg|E")>
    Public Sub AddsLine(docType As Integer, price As Decimal, percent As Decimal, vat As Integer, cells As String)
        Dim s As New Site(), id = Site.MakeTemplate(docType, "ADD" & docType), url = Site.TemplateUrl(id)
        s.SignIn("tester")
        Dim r = s.Post(url, LookUp(s, url, "M001"), "btnSaveMaterial", "txtAmount", "3", "txtDiscount", "10", "ddlDiscount", "2", "ddlVAT", "1")
        Assert.Equal(302, r.Status)
        Dim line = Lines(id).Single()
        ' Skip(1) drops the detail ID. The code stays a string, and every other value is turned
        ' into a Decimal.
        Assert.Equal(New Object() {"M001", 1D, 3D, price, 0D, percent, CDec(vat)}, line.ItemArray.Skip(1).Select(Function(v, i) If(i = 0, v, CDec(v))).ToArray())
        Assert.Matches(">M001</a></td>\s*<td[^>]*>Chicken Breast</td><td[^>]*>" & cells.Replace("|", "</td><td[^>]*>") & "</td>", s.Follow(r).Body)
    End Sub

    <Theory>
    <InlineData("10-1", "M003 M001 M002")>
    <InlineData("20-2-10", "M001 M003 M002")>
    <InlineData("40-3", "M001 M002 M003")>
    Public Sub PutsNewLineAtChosenPosition(order As String, codes As String)
        ' The template starts with M001 at ordering 10 and M002 at 20. The posted ddlorder value
        ' decides where M003 lands: "10-1" puts it first, "20-2-10" between them and "40-3" last.
        Dim s As New Site(), id = Site.MakeTemplate(17, "ORDER", New Object() {10, 1, 1, 1, 0, 0, 0, 0}, New Object() {20, 2, 4, 1, 0, 0, 0, 0}), url = Site.TemplateUrl(id)
        s.SignIn("tester")
        Assert.Equal(302, s.Post(url, LookUp(s, url, "M003"), "btnSaveMaterial", "ddlorder", order).Status)
        Assert.Equal(codes, String.Join(" ", Lines(id).Select(Function(l) l("MaterialCode"))))
    End Sub

    <Fact>
    Public Sub EditsLine()
        Dim s As New Site(), id = Site.MakeTemplate(1, "EDIT", New Object() {10, 1, 1, 10, 85, 0, 0, 1}, New Object() {20, 2, 4, 2, 1200, 0, 0, 1})
        s.SignIn("tester")
        Dim lineId = Lines(id)(0)("TemplateDetailID")
        ' The edit link on the page carries the line's ID and its ordering, which may be negative,
        ' and both are reused to open the edit form.
        Dim link = Regex.Match(s.GetPage(Site.TemplateUrl(id)), "<a href=""[^""]*DocDetailID=" & lineId & "&[^""]*DocDetailOrdering=([\d-]+)[^""]*"">M001</a>")
        Assert.True(link.Success)
        Dim url = Site.TemplateUrl(id, 3) & "&ModeEdit=1&DocDetailID=" & lineId & "&DocDetailOrdering=" & link.Groups(1).Value
        Dim html = s.GetPage(url)
        Assert.Equal({"M001", "10.00"}, {Site.FormValues(html)("txtCode"), Site.FormValues(html)("txtAmount")})
        ' Switching the unit to Box refills the price from that unit's default, 800.00.
        html = s.Post(url, html, "ddlUnit", "ddlUnit", "2").Body
        Assert.Equal("800.00", Site.FormValues(html)("txtPricePerUnit"))
        Assert.Equal(302, s.Post(url, html, "btnSaveMaterial", "txtAmount", "4").Status)
        ' Unit, amount and price of the first line: unit 2, amount 4 and the refilled 800.
        Assert.Equal({2D, 4D, 800D}, Lines(id)(0).ItemArray.Skip(2).Take(3).Select(Function(v) CDec(v)))
    End Sub

    <Fact>
    Public Sub DeletesCheckedLines()
        Dim s As New Site(), id = Site.MakeTemplate(17, "DELETE", New Object() {10, 1, 1, 1, 0, 0, 0, 0}, New Object() {20, 2, 4, 1, 0, 0, 0, 0}, New Object() {30, 3, 3, 1, 0, 0, 0, 0})
        s.SignIn("tester")
        Dim ids = Lines(id).Select(Function(l) CInt(l("TemplateDetailID"))).ToArray(), url = Site.TemplateUrl(id)
        ' Two IDs joined by a comma is what ASP.NET reads when two checkboxes named chk are
        ' ticked, because it joins repeated form values with commas.
        Assert.Equal(302, s.Post(url, s.GetPage(url), "btnDelete", "chk", ids(0) & "," & ids(1)).Status)
        Assert.Equal({ids(2)}, Lines(id).Select(Function(l) CInt(l("TemplateDetailID"))))
    End Sub
End Class
