Namespace POSInventoryPOROModule
    ''' <summary>
    ''' Header of one document template together with its lines and their totals. The template
    ''' module's Template_LoadTemplateDetail fills an instance of this class, DocSummary included,
    ''' as the rule tests show.
    ''' </summary>
    Public Class DocumentTemplate_Data
        Public TemplateID As Integer
        Public TemplateShopID As Integer
        Public DocumentType As Integer
        Public TemplateCode As String = ""
        Public TemplateName As String = ""
        Public TemplateNote As String = ""
        ''' <summary>
        ''' Starts at -1 rather than the Integer default 0. The header tests expect a cancelled
        ''' template to be stored with status 99.
        ''' </summary>
        Public TemplateStatus As Integer = -1
        Public VendorID As Integer
        Public VendorGroupID As Integer
        Public DefaultTaxType As Integer
        ''' <summary>
        ''' Today is read when the object is created and has no time part. ToDate stays at
        ''' DateTime.MinValue until it is set.
        ''' </summary>
        Public FromDate As DateTime = Today
        Public ToDate As DateTime
        Public InsertStaffID As Integer
        Public UpdateStaffID As Integer
        Public CancelStaffID As Integer
        ''' <summary>
        ''' Both are created with the object, so a new instance can take lines and be read for
        ''' totals without a Nothing check.
        ''' </summary>
        Public TemplateDetailList As New List(Of DocumentTemplateDetail_Data)
        Public DocSummary As New DocumentSummary_Data
    End Class

    Public Class DocumentTemplateDetail_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocDetailID As Integer
        Public DocDetailOrdering As Integer
        Public MaterialID As Integer
        Public MaterialCode As String = ""
        Public MaterialName As String = ""
        Public UnitID As Integer
        Public UnitName As String = ""
        Public Amount As Decimal
        Public PricePerUnit As Decimal
        Public MaterialDiscount As Decimal
        Public MaterialVATType As Integer
        Public MaterialNetPrice As Decimal
    End Class

    ''' <summary>
    ''' NetPrice is SubTotal less Discount, and GrandTotal is NetPrice plus only the VAT added on
    ''' top of prices. TotalVAT also counts the VAT already inside prices, as the worked numbers in
    ''' the rule tests show.
    ''' </summary>
    Public Class DocumentSummary_Data
        Public SubTotal As Decimal
        Public Discount As Decimal
        Public NetPrice As Decimal
        Public TotalVAT As Decimal
        Public GrandTotal As Decimal
    End Class

    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialName As String = ""
        Public MaterialTaxType As Integer
        Public AddAmount As Decimal
        Public AddUnitLargeID As Integer
    End Class

    ''' <summary>
    ''' One unit a material can be counted in, with its default price. On the page, switching a line
    ''' from Kg to Box refills the price from this default, 85.00 becoming 800.00 for the test
    ''' material.
    ''' </summary>
    Public Class MaterialUnitForDocDetail_Data
        Public UnitLargeID As Integer
        Public UnitLargeName As String = ""
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

    Public Class ListVendorGroup_Data
        Public VendorGroupID As Integer
        Public VendorGroupName As String = ""
    End Class

    Public Class ListVendorDetail_Data
        Public VendorID As Integer
        Public VendorName As String = ""
    End Class
End Namespace
