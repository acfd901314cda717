Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports ClsWebInventory
Imports pRoMiSeLanguage

' Library rules: a line's total, a template's summary, texts of the language file, text fallbacks, date lists.
Public Class RuleTests
    Private Shared Function Inventory(cnn As MySqlConnection) As POSInventoryPOROModule.POSInventoryPOROModule
        ' The connection is opened here and disposed of by the caller's Using block.
        cnn.Open()
        Return New POSInventoryPOROModule.POSInventoryPOROModule(New CDBUtil(), cnn, 2, 1, 1)
    End Function

    ''' <summary>
    ''' Quantity 2 at 100 gives 200, and a flat discount of 20 or a 10 percent discount both leave
    ''' 180. VAT type 1 adds 7 percent on top (192.6), while types 0 and 2 keep 180.
    ''' </summary>
    <Theory>
    <InlineData(20, False, 0, 180)>
    <InlineData(10, True, 0, 180)>
    <InlineData(20, False, 1, 192.6)>
    <InlineData(10, True, 2, 180)>
    Public Sub LineTotalTakesDiscountAndVatOnTop(discount As Integer, isPercent As Boolean, vatType As Integer, total As Double)
        Using cnn As New MySqlConnection(Site.DbConnection)
            Assert.Equal(CDec(total), Inventory(cnn).CalculateMaterialTotalPrice(2, 100, discount, isPercent, vatType))
        End Using
    End Sub

    <Fact>
    Public Sub SummaryAddsVatOnTopAndCountsVatInside()
        Dim id = Site.MakeTemplate(1, "R1", New Object() {10, 1, 1, 10, 85, 50, 0, 1}, New Object() {20, 2, 4, 2, 1200, 0, 5, 2})
        Using cnn As New MySqlConnection(Site.DbConnection)
            Dim inv = Inventory(cnn), doc As New POSInventoryPOROModule.DocumentTemplate_Data, msg = ""
            Assert.True(inv.Template_LoadTemplateDetail(id, 1, 0, 0, doc, msg))
            Dim m = doc.DocSummary
            Assert.Equal({3250D, 170D, 3080D, 3136D}, {m.SubTotal, m.Discount, m.NetPrice, m.GrandTotal})
            ' The VAT inside is 2280 × 7/107, a repeating decimal, so both sides are rounded to 8
            ' places.
            Assert.Equal(Math.Round(56D + 2280D * 7D / 107D, 8), Math.Round(m.TotalVAT, 8))
            ' An unknown template ID returns False and puts a message in msg.
            Assert.False(inv.Template_LoadTemplateDetail(-1, 1, 0, 0, doc, msg))
            Assert.NotEmpty(msg)
        End Using
    End Sub

    <Theory>
    <InlineData(0, "A")>
    <InlineData(1, "default")>
    <InlineData(2, "default")>
    Public Sub LangTextFallsBackToItsDefault(index As Integer, expected As String)
        Dim list As New List(Of Language_Data) From {New Language_Data With {.Lang = "A"}, New Language_Data With {.Lang = ""}}
        ' Index 0 yields "A". An empty text (index 1) or an index past the end (2) yields the
        ' default.
        Assert.Equal(expected, InventoryUtil.GetLangText(list, index, "default"))
    End Sub

    <Theory>
    <InlineData(1, "Create Template", "<< Back to Document", "January")>
    <InlineData(2, "สร้างเทมเพลท", "<< กลับไปที่เอกสาร", "มกราคม")>
    Public Sub TextsAndMonthsFollowTheLanguage(langID As Integer, first As String, last As String, january As String)
        ' The path is relative to the folder of the test binaries, going two levels up to the
        ' source tree.
        Dim path = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../src/Resources/Language02.xml")
        Dim texts = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10014, 1, -1, langID, path).Select(Function(t) t.Lang).ToList()
        ' Page 10014, section 1 holds 11 texts. CObj makes the array hold Objects, so the count
        ' and the strings compare together.
        Assert.Equal({11, first, last}, {CObj(texts.Count), texts(0), texts(10)})
        Dim lists = {Shops.DropDownListDate.Year(langID, 1, 1), Shops.DropDownListDate.Month(langID), Shops.DropDownListDate.Day(langID)}
        Assert.All(lists, Sub(l) Assert.Equal(-1, l(0).Value))
        Assert.Equal(january, lists(1)(1).Text)
    End Sub
End Class
