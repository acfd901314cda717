' Header jobs: saving, cancelling (and who may), vendor lists and VAT, code length by type, a branch reaching head office.
Public Class HeaderTests
    ''' <summary>
    ''' Returns the opening tag of the element with the given id, or "" when none is found; Attr
    ''' then returns Nothing for it.
    ''' </summary>
    Private Shared Function Tag(html As String, id As String) As String
        Return Regex.Match(html, "<\w+\b[^>]*\sid=""" & id & """[^>]*>").Value
    End Function

    Private Shared Function SignedIn() As Site
        Dim s As New Site()
        s.SignIn("tester")
        Return s
    End Function

    <Fact>
    Public Sub SaveStoresAndShowsHeaderChanges()
        Dim id = Site.MakeTemplate(1, "H8")
        Dim url = Site.TemplateUrl(id), s = SignedIn()
        ' The vendor group is posted first because each post sends the page the previous reply
        ' rendered, and the vendor list offered depends on that group.
        Dim html = s.Post(url, s.GetPage(url), "ddlVendorGroup", "ddlVendorGroup", "2").Body
        html = s.Post(url, html, "ddlVendor", "ddlVendor", "3").Body
        Dim r = s.Post(url, html, "btnSave", "txtTemplateName", "Saved name", "txtNote", "Saved note", "ddlvendorvattype", "2")
        Assert.Equal(302, r.Status)
        Assert.Contains("DocumentTemplate.aspx?Action=2&DocumentID=" & id & "&DocumentShopID=1&", r.Location)
        html = s.Follow(r).Body
        Dim f = Site.FormValues(html)
        Assert.Equal({"Saved name", "Saved note", "2", "3"}, {f("txtTemplateName"), f("txtNote"), f("ddlVendorGroup"), f("ddlVendor")})
        ' The updater name shown belongs to staff 2, the StaffID in the URL, which is also the
        ' UpdateStaffID checked below.
        Assert.Contains("Updated by: </span><span>Somchai  Manager</span>", html)
        Dim row = Site.Sql("SELECT TemplateName, TemplateNote, VendorID, DefaultTaxType, UpdateStaffID FROM documenttemplate WHERE TemplateID=@p0", id).Rows(0)
        ' Every column is turned into a string so the row can be compared with one array.
        Assert.Equal({"Saved name", "Saved note", "3", "2", "2"}, row.ItemArray.Select(Function(v) CStr(v)))
    End Sub

    <Fact>
    Public Sub CancelNeedsTheRightAndShowsWhoCancelled()
        Dim id = Site.MakeTemplate(1, "H9")
        Dim url = Site.TemplateUrl(id), s = SignedIn()
        ' Swapping the StaffID and StaffRoleID pair opens the page as staff 3 with role 2, for
        ' whom the cancel button is rendered disabled.
        Dim clerk = s.GetPage(url.Replace("StaffID=2&StaffRoleID=1", "StaffID=3&StaffRoleID=2"))
        Assert.NotNull(Site.Attr(Tag(clerk, "btnCancelDocment"), "disabled"))
        Dim html = s.GetPage(url)
        Assert.Null(Site.Attr(Tag(html, "btnCancelDocment"), "disabled"))
        ' No field changes; the button itself is the event target.
        Dim r = s.Post(url, html, "btnCancelDocment")
        Assert.Equal(302, r.Status)
        html = s.Follow(r).Body
        Assert.Matches("id=""lbDocumentStatus""[^>]*>Cancelled<", html)
        Assert.Contains("Cancel by: </span><span>Somchai  Manager</span>", html)
        Assert.Matches("display\s*:\s*none", Site.Attr(Tag(html, "trEdit"), "style"))
        Dim row = Site.Sql("SELECT TemplateStatus, CancelStaffID FROM documenttemplate WHERE TemplateID=@p0", id).Rows(0)
        ' 99 is the stored cancelled status, and 2 is the staff from the URL.
        Assert.Equal({99, 2}, row.ItemArray.Select(Function(v) CInt(v)))
    End Sub

    <Fact>
    Public Sub VendorGroupListsItsVendorsAndVendorChoosesItsVat()
        Dim url = Site.TemplateUrl(Site.MakeTemplate(1, "H10")), s = SignedIn()
        Dim html = s.Post(url, s.GetPage(url), "ddlVendorGroup", "ddlVendorGroup", "1").Body
        ' Expected order is by VendorID, joining group and vendor on both group and shop.
        Dim vendors = Site.Sql("SELECT v.VendorName FROM vendors v JOIN vendorgroup g ON g.VendorGroupID=v.VendorGroupID AND g.ShopID=v.ShopID WHERE g.VendorGroupID=1 ORDER BY v.VendorID")
        Dim listed = Regex.Match(html, "<select[^>]*name=""ddlVendor""[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' The list starts with the "-- Select --" entry. Option texts are HTML-decoded before they
        ' are compared with the raw names.
        Assert.Equal({"-- Select --"}.Concat(vendors.Rows.Cast(Of Data.DataRow).Select(Function(v) CStr(v(0)))),
            Regex.Matches(listed, ">([^<]*)</option>").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)))
        html = s.Post(url, html, "ddlVendor", "ddlVendor", "2").Body
        Assert.Equal(CStr(Site.Scalar("SELECT DefaultTaxType FROM vendors WHERE VendorID=2")), Site.FormValues(html)("ddlvendorvattype"))
    End Sub

    <Fact>
    Public Sub DocumentTypeSetsTheCodeLength()
        Dim s = SignedIn()
        ' PageUrl has no Action, so this is the create form. Document type 17 limits the code to 6
        ' characters and type 1 to 50.
        Dim html = s.Post(Site.PageUrl, s.GetPage(Site.PageUrl), "ddlDocumentType", "ddlDocumentType", "17").Body
        Assert.Equal("6", Site.Attr(Tag(html, "txtTemplateCode"), "maxlength"))
        html = s.Post(Site.PageUrl, html, "ddlDocumentType", "ddlDocumentType", "1").Body
        Assert.Equal("50", Site.Attr(Tag(html, "txtTemplateCode"), "maxlength"))
    End Sub

    <Theory>
    <InlineData("IPConnection", "no-such-host")>
    <InlineData("DatabaseName", "no_such_db")>
    Public Sub BranchWorksOnlyWhileHeadOfficeAnswers(column As String, broken As String)
        ' The page is opened for inventory 2 while the template is shop 1's. Each case breaks
        ' either the host or the database name of shop 1 in shopipconnection.
        Dim id = Site.MakeTemplate(17, "BRANCH")
        Dim url = Site.PageUrl.Replace("InvenID=1", "InvenID=2") & "&Action=2&DocumentTypeID=17&DocumentID=" & id & "&DocumentShopID=1"
        Dim buttons = {"btnCreateDocument", "btnSeachDocument", "btnSave", "btnCancelDocment"}
        Dim message = "Cannot connect to head office. Please try again later."
        Dim s = SignedIn()
        Dim html = s.GetPage(url)
        Assert.Equal("BRANCH", Site.FormValues(html)("txtTemplateCode"))
        ' Before the break, every button but create is enabled; Skip(1) leaves create unchecked.
        Assert.All(buttons.Skip(1), Sub(b) Assert.Null(Site.Attr(Tag(html, b), "disabled")))
        Dim good = Site.Scalar("SELECT " & column & " FROM shopipconnection WHERE ShopID=1")
        Dim posted As Site.Reply
        Try
            ' The Finally block restores the saved value even when a request throws, so later
            ' tests still find shop 1 reachable.
            Site.Sql("UPDATE shopipconnection SET " & column & "=@p0 WHERE ShopID=1", broken)
            posted = s.Post(url, html, "btnCreateDocument", "ddlVendorGroup", "1")
            html = s.GetPage(url)
        Finally
            Site.Sql("UPDATE shopipconnection SET " & column & "=@p0 WHERE ShopID=1", good)
        End Try
        ' A failed create answers 200 with the message, instead of the 302 a successful post
        ' gives.
        Assert.Equal(200, posted.Status)
        Assert.Contains(message, posted.Body)
        ' After head office could not be reached, the next plain GET renders all four buttons
        ' disabled and repeats the message.
        Assert.All(buttons, Sub(b) Assert.NotNull(Site.Attr(Tag(html, b), "disabled")))
        Assert.Contains(message, html)
    End Sub
End Class
