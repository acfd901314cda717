Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    ''' <summary>
    ''' Settings of one document type as ListSetting reads them from the documenttype table.
    ''' DocumentTypeName holds the Thai name when the list was built with langID 2, and the English
    ''' name otherwise.
    ''' </summary>
    Public Class DocumentTemplateSetting_Data
        Public DocumentTypeID As Integer
        Public DocumentTypeName As String = ""
        Public UsePrice As Integer
        Public MaxLenTemplatecode As Integer
    End Class

    ''' <summary>
    ''' A value and text pair. Status builds these, and SearchDocumentTemplate matches
    ''' TemplateStatus against Value to find the text it shows.
    ''' </summary>
    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    Public Class Documents

        ' The button disables itself when clicked and posts back once.
        Public Shared Sub ClickOnceButton(ByVal page As Page, ByVal button As HtmlButton)
            ' The trailing return false stops the button's own default action. The page is then
            ' posted only by the generated postback script, and the disabled flag keeps later
            ' clicks from starting another post while the first is under way.
            button.Attributes("onclick") = "this.disabled=true;" & page.ClientScript.GetPostBackEventReference(button, "") & ";return false;"
        End Sub

        Public Shared Function CheckRequestOnlineMode(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal documentTypeID As Integer) As Integer
            ' documentTypeID is sent as the parameter @p0 rather than joined into the SQL text.
            Dim dt As DataTable = objDB.List("SELECT RequestOnline FROM documenttype WHERE DocumentTypeID=@p0", objCnn, documentTypeID)
            ' The first row's RequestOnline is returned. An unknown document type gives 0.
            If dt.Rows.Count > 0 Then Return CInt(dt.Rows(0)("RequestOnline"))
            Return 0
        End Function

        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            Dim list As New List(Of ListItem_Data)
            ' Value 1 matches the TemplateStatus that Template_NewTemplateDocument writes, and 99
            ' the one Template_CancelTemplate writes. langID 2 gives the Thai text and any other
            ' value gives English.
            list.Add(New ListItem_Data With {.Value = 1, .Text = If(langID = 2, "ใช้งาน", "Working")})
            list.Add(New ListItem_Data With {.Value = 99, .Text = If(langID = 2, "ยกเลิก", "Cancelled")})
            Return list
        End Function

        Public Shared Function GetDocumentTemplateSetting(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal langID As Integer) As List(Of DocumentTemplateSetting_Data)
            ' An empty filter lists every document type, ordered by DocumentTypeID.
            Return ListSetting(objDB, objCnn, langID, "")
        End Function

        ' A type without settings gives UsePrice 0 and MaxLenTemplatecode 0.
        Public Shared Function GetDocumentTemplateSettingForDocumentType(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal documentTypeID As Integer, ByVal langID As Integer) As DocumentTemplateSetting_Data
            ' The filter text names @p0, which ListSetting fills from the trailing documentTypeID
            ' argument.
            Dim list As List(Of DocumentTemplateSetting_Data) = ListSetting(objDB, objCnn, langID, " WHERE DocumentTypeID=@p0", documentTypeID)
            If list.Count > 0 Then Return list(0)
            ' The fallback keeps the asked-for id with an empty name, so callers never get
            ' Nothing.
            Return New DocumentTemplateSetting_Data With {.DocumentTypeID = documentTypeID}
        End Function

        Public Shared Function IsDocumentTemplateUsePriceColumn(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal langID As Integer, ByVal documentTypeID As Integer) As Integer
            ' Because it goes through the fallback above, an unknown document type gives 0 here
            ' rather than an error.
            Return GetDocumentTemplateSettingForDocumentType(objDB, objCnn, documentTypeID, langID).UsePrice
        End Function

        Private Shared Function ListSetting(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal langID As Integer, ByVal where As String, ByVal ParamArray values() As Object) As List(Of DocumentTemplateSetting_Data)
            Dim list As New List(Of DocumentTemplateSetting_Data)
            ' SELECT * is read through the columns DocumentTypeID, UsePrice, MaxLenTemplateCode,
            ' DocumentTypeName and DocumentTypeNameThai. Those columns must exist, and the numeric
            ' ones must be non-null for the conversions below.
            Dim dt As DataTable = objDB.List("SELECT * FROM documenttype" & where & " ORDER BY DocumentTypeID", objCnn, values)
            For Each dr As DataRow In dt.Rows
                list.Add(New DocumentTemplateSetting_Data With {.DocumentTypeID = dr("DocumentTypeID"), .UsePrice = dr("UsePrice"), .MaxLenTemplatecode = dr("MaxLenTemplateCode"),
                    .DocumentTypeName = If(langID = 2, dr("DocumentTypeNameThai"), dr("DocumentTypeName"))})
            Next
            Return list
        End Function

    End Class
End Namespace
