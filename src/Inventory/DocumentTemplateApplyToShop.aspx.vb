Imports System.Web
Imports System.Web.UI.WebControls
Imports POSInventoryPOROModule
Imports ClsWebInventory

Partial Public Class Inventory_DocumentTemplateApplyToShop
    Inherits Inventory_WindowPage

    ''' <summary>
    ''' The template being copied. It is loaded on every request, including postbacks, so
    ''' btnApply_Click finds it filled.
    ''' </summary>
    Private docData As New DocumentTemplate_Data
    Private langID As Integer = 1
    Private staffID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Q gives 0 for a missing or non-numeric query value.
        langID = Q("LangID")
        staffID = Q("StaffID")
        Dim msg As String = ""
        Dim objInv As New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, Q("InvenID"), langID)
        ' The template is looked up by DocumentID and DocumentShopID; the two zeros fill the
        ' old-template arguments. On failure the Apply button is disabled and the shop list is not
        ' built.
        If Not objInv.Template_LoadTemplateDetail(Q("DocumentID"), Q("DocumentShopID"), 0, 0, docData, msg) Then
            lblMessage.Text = HttpUtility.HtmlEncode(msg)
            btnApply.Enabled = False
            Exit Sub
        End If
        lblTemplateCode.Text = HttpUtility.HtmlEncode(docData.TemplateCode)
        lblTemplateName.Text = HttpUtility.HtmlEncode(docData.TemplateName)
        ' The checklist is filled only on the first request. Adding the items again on a postback
        ' would duplicate them next to the ones the page brings back.
        If Not Page.IsPostBack Then
            Dim shops As New List(Of Shop_Data)
            ' The Boolean result and msg are not checked. No shops simply leads to the message
            ' below.
            ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, Q("StaffRoleID"), shops, msg)
            For Each s As Shop_Data In shops
                ' The template's own shop is left out so a template is never copied onto itself.
                If s.ShopID <> docData.TemplateShopID Then cblShops.Items.Add(New ListItem(s.ShopName, s.ShopID))
            Next
            If cblShops.Items.Count = 0 Then lblMessage.Text = "There is no other inventory to apply to."
        End If
    End Sub

    ''' <summary>
    ''' Selected shops are copied in list order and the loop stops at the first failure. Shops
    ''' copied before it keep their copies, and the message then shows the error instead of the
    ''' applied names.
    ''' </summary>
    Protected Sub btnApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
        Dim names As New List(Of String)
        Dim msg As String = ""
        For Each item As ListItem In cblShops.Items
            If item.Selected Then
                If Not CopyTemplate(CInt(item.Value), msg) Then
                    lblMessage.Text = HttpUtility.HtmlEncode(msg)
                    Exit Sub
                End If
                names.Add(item.Text)
            End If
        Next
        ' If nothing was selected, the message asks for a choice instead.
        lblMessage.Text = If(names.Count = 0, "Choose an inventory.", "Applied to: " & HttpUtility.HtmlEncode(String.Join(", ", names)))
    End Sub

    ''' <summary>
    ''' The module is built with the target shopID as its inventory. The new template row, its
    ''' header and its lines therefore belong to that shop, and the staff of the page is recorded as
    ''' their author.
    ''' </summary>
    Private Function CopyTemplate(ByVal shopID As Integer, ByRef msg As String) As Boolean
        Dim objInv As New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, shopID, langID)
        Dim newDoc As New DocumentTemplate_Data
        ' newDoc is replaced with the new row's TemplateID and the target shop, which the next two
        ' calls need to find the row.
        If Not objInv.Template_NewTemplateDocument(docData.DocumentType, newDoc, msg) Then Return False
        ' The overload with vendor, tax type and dates is used. Dates that were NULL at the source
        ' were loaded as the empty date and are written back as NULL.
        If Not objInv.Template_SaveTemplateDataIntoDB(newDoc, docData.TemplateCode, docData.TemplateName, docData.TemplateNote, docData.VendorID,
            docData.DefaultTaxType, docData.FromDate, docData.ToDate, msg) Then Return False
        For Each line As DocumentTemplateDetail_Data In docData.TemplateDetailList
            ' The loaded MaterialDiscount is already an amount, with any percent turned into money
            ' by Template_LoadTemplateDetail, so it goes in as DiscountAmount with percent 0. For
            ' example, 10 × 5 at 10 percent is stored as DiscountAmount 5.
            If Not objInv.Template_AddDocDetailForRODocument(newDoc, line.MaterialID, line.Amount, line.UnitID, line.PricePerUnit, line.MaterialDiscount, 0,
                line.MaterialVATType, line.DocDetailOrdering, msg) Then Return False
        Next
        Return True
    End Function
End Class
