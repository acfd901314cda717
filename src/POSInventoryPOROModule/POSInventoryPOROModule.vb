Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule
    ' Document templates of one inventory, worked on by one staff.
    Public Class POSInventoryPOROModule
        Private objDB As CDBUtil
        Private objCnn As MySqlConnection
        Private staffID As Integer
        Private inventoryID As Integer
        Private langID As Integer
        ''' <summary>
        ''' VAT rate as a percent, so 7 means 7 percent. It stays 0 when the property table has no
        ''' row, and then no VAT is ever added or extracted.
        ''' </summary>
        Private vatRate As Decimal = 0

        ''' <summary>
        ''' All three flags stay False unless the staff's role row has the matching column set to 1.
        ''' </summary>
        Public StaffCanPODocument As Boolean = False
        Public StaffCanApproveDocument As Boolean = False
        Public StaffCanCancelDocument As Boolean = False

        ''' <summary>
        ''' Two queries run on cnn here, so the connection must already be open when the module is
        ''' built.
        ''' </summary>
        Public Sub New(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            objDB = db
            objCnn = cnn
            Me.staffID = staffID
            Me.inventoryID = inventoryID
            Me.langID = langID
            ' Rights come from the role that the staff row points to. An unknown staff leaves all
            ' three flags False.
            Dim dt As DataTable = objDB.List("SELECT r.CanPODocument, r.CanApproveDocument, r.CanCancelDocument FROM staffs s INNER JOIN staffrole r ON r.StaffRoleID=s.StaffRoleID WHERE s.StaffID=@p0", objCnn, staffID)
            If dt.Rows.Count > 0 Then
                StaffCanPODocument = CInt(dt.Rows(0)("CanPODocument")) = 1
                StaffCanApproveDocument = CInt(dt.Rows(0)("CanApproveDocument")) = 1
                StaffCanCancelDocument = CInt(dt.Rows(0)("CanCancelDocument")) = 1
            End If
            ' Only the row with the lowest PropertyID is read.
            dt = objDB.List("SELECT VATRate FROM property ORDER BY PropertyID LIMIT 1", objCnn)
            If dt.Rows.Count > 0 Then vatRate = dt.Rows(0)("VATRate")
        End Sub

        ' Amount x price less the discount (an amount, or that percent of amount x price), plus VAT for VAT type 1 (excluded from the price).
        Public Function CalculateMaterialTotalPrice(ByVal amount As Decimal, ByVal pricePerUnit As Decimal, ByVal discount As Decimal, ByVal discountIsPercent As Boolean, ByVal vatType As Integer) As Decimal
            ' Example: amount 2 at price 50 gives 100. A 10 percent discount is 10 of that gross,
            ' leaving 90, and VAT type 1 at rate 7 adds 6.3 for 96.3.
            Dim total As Decimal = amount * pricePerUnit
            If discountIsPercent Then discount = total * discount / 100
            total -= discount
            ' Any other VAT type returns the net without change; for type 2 the VAT is already
            ' inside the price.
            If vatType = 1 Then total += total * vatRate / 100
            Return total
        End Function

#Region "Material and vendor"
        ''' <summary>
        ''' docData is not used. Matches are added to listMaterial, which must already be a list,
        ''' and resultText is set only when nothing matches.
        ''' </summary>
        Public Function Material_GetMaterialByCode(ByVal materialCode As String, ByVal docData As DocumentTemplate_Data, ByRef listMaterial As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            Return FindMaterial(materialCode, "", listMaterial, resultText)
        End Function

        ''' <summary>
        ''' Same lookup as above, but only materials marked IsPrefinish=1 are found.
        ''' </summary>
        Public Function Material_GetPrefinishMaterialByCode(ByVal materialCode As String, ByVal docData As DocumentTemplate_Data, ByRef listMaterial As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            Return FindMaterial(materialCode, " AND m.IsPrefinish=1", listMaterial, resultText)
        End Function

        ''' <summary>
        ''' where is appended to the SQL text as it stands; only the fixed strings of the two
        ''' callers above are passed. Each default unit row gives one entry, and a material without
        ''' one gets AddUnitLargeID 0 through the LEFT JOIN and IFNULL.
        ''' </summary>
        Private Function FindMaterial(ByVal materialCode As String, ByVal where As String, ByRef listMaterial As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            Dim dt As DataTable = objDB.List("SELECT m.MaterialID, m.MaterialName, m.MaterialTaxType, m.AddAmount, IFNULL(u.UnitLargeID, 0) AS AddUnitLargeID FROM materials m " &
                "LEFT JOIN materialunit u ON u.MaterialID=m.MaterialID AND u.IsDefault=1 WHERE m.MaterialCode=@p0" & where, objCnn, materialCode)
            For Each dr As DataRow In dt.Rows
                listMaterial.Add(New ListMaterialDetail_Data With {.MaterialID = dr("MaterialID"), .MaterialName = dr("MaterialName"),
                    .MaterialTaxType = dr("MaterialTaxType"), .AddAmount = dr("AddAmount"), .AddUnitLargeID = dr("AddUnitLargeID")})
            Next
            If dt.Rows.Count = 0 Then resultText = "No Data"
            ' True when at least one material matched.
            Return dt.Rows.Count > 0
        End Function

        ' The units a material is counted in, with their prices; IsDefault marks the one a new line takes.
        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal docData As DocumentTemplate_Data, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal defaultUnitOnly As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Dim list As New List(Of MaterialUnitForDocDetail_Data)
            ' @p1 is 0 when all units are wanted, which makes the condition true for every row,
            ' and 1 when only the default unit is wanted. Rows are ordered by UnitLargeID.
            Dim dt As DataTable = objDB.List("SELECT mu.UnitLargeID, u.UnitLargeName, mu.DefaultPrice, mu.IsDefault FROM materialunit mu INNER JOIN unitlarge u ON u.UnitLargeID=mu.UnitLargeID " &
                "WHERE mu.MaterialID=@p0 AND (@p1=0 OR mu.IsDefault=1) ORDER BY mu.UnitLargeID", objCnn, materialID, If(defaultUnitOnly, 1, 0))
            For Each dr As DataRow In dt.Rows
                list.Add(New MaterialUnitForDocDetail_Data With {.UnitLargeID = dr("UnitLargeID"), .UnitLargeName = dr("UnitLargeName"), .DefaultPrice = dr("DefaultPrice"), .IsDefault = CInt(dr("IsDefault")) = 1})
            Next
            Return list
        End Function

        ''' <summary>
        ''' All vendor groups, not limited to the inventory, are added to the caller's list. True is
        ''' returned whenever the method returns.
        ''' </summary>
        Public Function Vendor_ListVendorGroup(ByRef listVendorGroup As List(Of ListVendorGroup_Data), ByRef resultText As String) As Boolean
            For Each dr As DataRow In objDB.List("SELECT VendorGroupID, VendorGroupName FROM vendorgroup ORDER BY VendorGroupID", objCnn).Rows
                listVendorGroup.Add(New ListVendorGroup_Data With {.VendorGroupID = dr("VendorGroupID"), .VendorGroupName = dr("VendorGroupName")})
            Next
            Return True
        End Function

        ''' <summary>
        ''' Only vendors of the given group and shop are added, matching how groups belong to a
        ''' shop. True is returned whenever the method returns.
        ''' </summary>
        Public Function Vendor_ListVendor(ByVal vendorGroupID As Integer, ByVal vendorShopID As Integer, ByRef listVendor As List(Of ListVendorDetail_Data), ByRef resultText As String) As Boolean
            For Each dr As DataRow In objDB.List("SELECT VendorID, VendorName FROM vendors WHERE VendorGroupID=@p0 AND ShopID=@p1 ORDER BY VendorID", objCnn, vendorGroupID, vendorShopID).Rows
                listVendor.Add(New ListVendorDetail_Data With {.VendorID = dr("VendorID"), .VendorName = dr("VendorName")})
            Next
            Return True
        End Function
#End Region

#Region "Template"
        ''' <summary>
        ''' A new template row is inserted for this module's inventory and staff with TemplateStatus
        ''' 1. docData is then replaced, and its code, name and other header fields stay at their
        ''' defaults until a save call.
        ''' </summary>
        Public Function Template_NewTemplateDocument(ByVal documentTypeID As Integer, ByRef docData As DocumentTemplate_Data, ByRef resultText As String) As Boolean
            If Not Execute("INSERT INTO documenttemplate (TemplateShopID, DocumentTypeID, TemplateStatus, InsertStaffID, InsertDate) VALUES (@p0, @p1, 1, @p2, NOW())",
                resultText, inventoryID, documentTypeID, staffID) Then Return False
            ' LAST_INSERT_ID is kept per connection, so it must be read on the same objCnn right
            ' after the insert. Another insert on that connection in between would change it.
            docData = New DocumentTemplate_Data With {.TemplateID = objDB.List("SELECT LAST_INSERT_ID()", objCnn).Rows(0)(0), .TemplateShopID = inventoryID,
                .DocumentType = documentTypeID, .TemplateStatus = 1, .InsertStaffID = staffID}
            Return True
        End Function

        Public Function Template_SaveTemplateDataIntoDB(ByRef docData As DocumentTemplate_Data, ByVal templateCode As String, ByVal templateName As String, ByVal templateNote As String, ByRef resultText As String) As Boolean
            ' Only code, name and note are written. The row must match both TemplateID and
            ' TemplateShopID; a pair that matches nothing changes no row and still returns True.
            Return Execute("UPDATE documenttemplate SET TemplateCode=@p2, TemplateName=@p3, TemplateNote=@p4, UpdateStaffID=@p5, UpdateDate=NOW() WHERE TemplateID=@p0 AND TemplateShopID=@p1",
                resultText, docData.TemplateID, docData.TemplateShopID, templateCode, templateName, templateNote, staffID)
        End Function

        ' An unset date (Nothing) is kept as no date.
        Public Function Template_SaveTemplateDataIntoDB(ByRef docData As DocumentTemplate_Data, ByVal templateCode As String, ByVal templateName As String, ByVal templateNote As String, ByVal vendorID As Integer, ByVal defaultTaxType As Integer, ByVal fromDate As DateTime, ByVal toDate As DateTime, ByRef resultText As String) As Boolean
            ' The values are listed in the order of their @p numbers: @p0 TemplateID, @p1 shop,
            ' @p5 staff, @p6 vendor, @p7 tax type, @p8 and @p9 the dates.
            Return Execute("UPDATE documenttemplate SET TemplateCode=@p2, TemplateName=@p3, TemplateNote=@p4, UpdateStaffID=@p5, UpdateDate=NOW(), VendorID=@p6, DefaultTaxType=@p7, FromDate=@p8, ToDate=@p9 WHERE TemplateID=@p0 AND TemplateShopID=@p1",
                resultText, docData.TemplateID, docData.TemplateShopID, templateCode, templateName, templateNote, staffID, vendorID, defaultTaxType,
                If(fromDate = Nothing, DBNull.Value, fromDate), If(toDate = Nothing, DBNull.Value, toDate))
        End Function

        Public Function Template_CancelTemplate(ByRef docData As DocumentTemplate_Data, ByRef resultText As String) As Boolean
            ' 99 is the value that Documents.Status shows as cancelled.
            If Not Execute("UPDATE documenttemplate SET TemplateStatus=99, CancelStaffID=@p2, CancelDate=NOW() WHERE TemplateID=@p0 AND TemplateShopID=@p1",
                resultText, docData.TemplateID, docData.TemplateShopID, staffID) Then Return False
            ' The in-memory copy is changed only after the UPDATE succeeded, so a failure leaves
            ' docData as it was.
            docData.TemplateStatus = 99
            docData.CancelStaffID = staffID
            Return True
        End Function

        ' Header and lines (in TemplateDetailOrdering, TemplateDetailID order) with the summary.
        Public Function Template_LoadTemplateDetail(ByVal templateID As Integer, ByVal templateShopID As Integer, ByVal oldTemplateID As Integer, ByVal oldTemplateShopID As Integer, ByRef docData As DocumentTemplate_Data, ByRef resultText As String) As Boolean
            ' The template must belong to the given shop. The LEFT JOIN gives VendorGroupID 0 when
            ' the vendor row is missing.
            Dim dt As DataTable = objDB.List("SELECT t.*, IFNULL(v.VendorGroupID, 0) AS VendorGroupID FROM documenttemplate t LEFT JOIN vendors v ON v.VendorID=t.VendorID WHERE t.TemplateID=@p0 AND t.TemplateShopID=@p1",
                objCnn, templateID, templateShopID)
            If dt.Rows.Count = 0 Then
                ' Thai message for langID 2, English otherwise.
                resultText = If(langID = 2, "ไม่พบเทมเพลท", "Template not found")
                Return False
            End If
            Dim dr As DataRow = dt.Rows(0)
            docData = New DocumentTemplate_Data With {.TemplateID = templateID, .TemplateShopID = templateShopID, .DocumentType = dr("DocumentTypeID"),
                .TemplateCode = dr("TemplateCode"), .TemplateName = dr("TemplateName"), .TemplateNote = dr("TemplateNote"), .TemplateStatus = dr("TemplateStatus"),
                .VendorID = dr("VendorID"), .VendorGroupID = dr("VendorGroupID"), .DefaultTaxType = dr("DefaultTaxType"),
                .InsertStaffID = dr("InsertStaffID"), .UpdateStaffID = dr("UpdateStaffID"), .CancelStaffID = dr("CancelStaffID")}
            ' A NULL FromDate or ToDate leaves the empty date, which
            ' Template_SaveTemplateDataIntoDB turns back into NULL.
            docData.FromDate = If(IsDBNull(dr("FromDate")), Nothing, dr("FromDate"))
            If Not IsDBNull(dr("ToDate")) Then docData.ToDate = dr("ToDate")

            Dim sum As DocumentSummary_Data = docData.DocSummary
            Dim vatExcluded As Decimal = 0
            ' The INNER JOIN leaves out lines whose material row is missing. The LEFT JOIN gives
            ' an empty unit name when the unit is missing.
            dt = objDB.List("SELECT d.*, m.MaterialCode, m.MaterialName, IFNULL(u.UnitLargeName, '') AS UnitLargeName FROM documenttemplatedetail d INNER JOIN materials m ON m.MaterialID=d.MaterialID " &
                "LEFT JOIN unitlarge u ON u.UnitLargeID=d.UnitLargeID WHERE d.TemplateID=@p0 AND d.TemplateShopID=@p1 ORDER BY d.TemplateDetailOrdering, d.TemplateDetailID", objCnn, templateID, templateShopID)
            For Each dr In dt.Rows
                Dim line As New DocumentTemplateDetail_Data With {.DocumentID = templateID, .DocumentShopID = templateShopID, .DocDetailID = dr("TemplateDetailID"),
                    .DocDetailOrdering = dr("TemplateDetailOrdering"), .MaterialID = dr("MaterialID"), .MaterialCode = dr("MaterialCode"), .MaterialName = dr("MaterialName"),
                    .UnitID = dr("UnitLargeID"), .UnitName = dr("UnitLargeName"), .Amount = dr("Amount"), .PricePerUnit = dr("PricePerUnit"), .MaterialVATType = dr("VATType")}
                Dim gross As Decimal = line.Amount * line.PricePerUnit
                line.MaterialDiscount = dr("DiscountAmount")
                ' A DiscountPercent above 0 overrides DiscountAmount, taken from the gross: 4 × 25
                ' = 100 at 5 percent gives a discount of 5, whatever DiscountAmount holds.
                If dr("DiscountPercent") > 0 Then line.MaterialDiscount = gross * dr("DiscountPercent") / 100
                ' The discount is already money at this point, so it is passed with
                ' discountIsPercent False.
                line.MaterialNetPrice = CalculateMaterialTotalPrice(line.Amount, line.PricePerUnit, line.MaterialDiscount, False, line.MaterialVATType)
                docData.TemplateDetailList.Add(line)

                ' Net is the line after discount and before any added VAT; the summary VAT is
                ' based on it.
                Dim net As Decimal = gross - line.MaterialDiscount
                sum.SubTotal += gross
                sum.Discount += line.MaterialDiscount
                If line.MaterialVATType = 1 Then
                    ' Type 1 prices exclude VAT, so VAT is added on top: net 100 at rate 7 adds 7.
                    vatExcluded += net * vatRate / 100
                ElseIf line.MaterialVATType = 2 Then
                    ' Type 2 prices include VAT, so the VAT inside is extracted: net 107 at rate 7
                    ' gives 107 × 7 / 107 = 7. Other types add no VAT.
                    sum.TotalVAT += net * vatRate / (100 + vatRate)
                End If
            Next
            sum.NetPrice = sum.SubTotal - sum.Discount
            sum.TotalVAT += vatExcluded
            ' Only the excluded VAT is added, since included VAT is already in the net. With the
            ' two lines above, NetPrice is 207, TotalVAT 14 and GrandTotal 214.
            sum.GrandTotal = sum.NetPrice + vatExcluded
            Return True
        End Function

        Public Function Template_AddDocDetailForTransferRequest(ByRef docData As DocumentTemplate_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal ordering As Integer, ByRef resultText As String) As Boolean
            ' Transfer request lines carry no price, discount or VAT type, so those are stored as
            ' 0.
            Return SaveLine(docData, -1, materialID, amount, unitID, 0, 0, 0, 0, ordering, resultText)
        End Function

        Public Function Template_AddDocDetailForRODocument(ByRef docData As DocumentTemplate_Data, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal ordering As Integer, ByRef resultText As String) As Boolean
            Return SaveLine(docData, -1, materialID, amount, unitID, pricePerUnit, discountAmount, discountPercent, vatType, ordering, resultText)
        End Function

        ''' <summary>
        ''' indexList is the position in docData.TemplateDetailList as last loaded, not a
        ''' TemplateDetailID.
        ''' </summary>
        Public Function Template_UpdateDocDetailForTransferRequest(ByRef docData As DocumentTemplate_Data, ByVal indexList As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal ordering As Integer, ByRef resultText As String) As Boolean
            Return SaveLine(docData, indexList, materialID, amount, unitID, 0, 0, 0, 0, ordering, resultText)
        End Function

        Public Function Template_UpdateDocDetailForRODocument(ByRef docData As DocumentTemplate_Data, ByVal indexList As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal ordering As Integer, ByRef resultText As String) As Boolean
            Return SaveLine(docData, indexList, materialID, amount, unitID, pricePerUnit, discountAmount, discountPercent, vatType, ordering, resultText)
        End Function

        ''' <summary>
        ''' Lines are deleted one at a time and the loop stops at the first failure; deletions
        ''' already done stay. TemplateDetailList is not changed, so it must be reloaded before
        ''' indexes are used again.
        ''' </summary>
        Public Function Template_DeleteTemplateDocDetail(ByVal docDetailID() As Integer, ByRef docData As DocumentTemplate_Data, ByRef resultText As String) As Boolean
            For Each id As Integer In docDetailID
                If Not Execute("DELETE FROM documenttemplatedetail WHERE TemplateID=@p0 AND TemplateShopID=@p1 AND TemplateDetailID=@p2", resultText, docData.TemplateID, docData.TemplateShopID, id) Then Return False
            Next
            Return True
        End Function

        ' indexList -1 adds a line; otherwise it is the index in TemplateDetailList of the line to change.
        Private Function SaveLine(ByVal docData As DocumentTemplate_Data, ByVal indexList As Integer, ByVal materialID As Integer, ByVal amount As Decimal, ByVal unitID As Integer, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal ordering As Integer, ByRef resultText As String) As Boolean
            ' One array serves both statements. Slot 10 is 0 for an insert, where only @p0 to @p9
            ' appear, and is set to the line's id for an update.
            Dim values() As Object = {docData.TemplateID, docData.TemplateShopID, ordering, materialID, unitID, amount, pricePerUnit, discountAmount, discountPercent, vatType, 0}
            ' Any negative index inserts, not only -1.
            If indexList < 0 Then
                Return Execute("INSERT INTO documenttemplatedetail (TemplateID, TemplateShopID, TemplateDetailOrdering, MaterialID, UnitLargeID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, VATType) " &
                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", resultText, values)
            End If
            ' The negative case was handled above, so only the upper bound is checked here.
            If indexList >= docData.TemplateDetailList.Count Then
                resultText = "Line " & indexList & " not found"
                Return False
            End If
            ' The loaded line's TemplateDetailID picks the row, so the update touches that one
            ' line of this template and shop.
            values(10) = docData.TemplateDetailList(indexList).DocDetailID
            Return Execute("UPDATE documenttemplatedetail SET TemplateDetailOrdering=@p2, MaterialID=@p3, UnitLargeID=@p4, Amount=@p5, PricePerUnit=@p6, DiscountAmount=@p7, DiscountPercent=@p8, VATType=@p9 " &
                "WHERE TemplateID=@p0 AND TemplateShopID=@p1 AND TemplateDetailID=@p10", resultText, values)
        End Function

        ''' <summary>
        ''' Any exception becomes False with its message in resultText. A statement that matches no
        ''' row still returns True.
        ''' </summary>
        Private Function Execute(ByVal sql As String, ByRef resultText As String, ByVal ParamArray values() As Object) As Boolean
            Try
                objDB.sqlExecute(sql, objCnn, values)
                Return True
            Catch ex As Exception
                resultText = ex.Message
                Return False
            End Try
        End Function
#End Region

    End Class
End Namespace
