Imports System.Configuration
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Globalization
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage
Imports pRoMiSeLanguage.pRoMiSeLanguage
Imports ClsWebInventory

Partial Public Class Inventory_DocumentTemplate
    Inherits System.Web.UI.Page


#Region "Local Variable"
    ''' <summary>
    ''' Database helper for the local connection. Page_Load opens objCnn through it, and the
    ''' ClsWebInventory helpers, StaffInfo, ShowVendor and GetDefaultVAT query through it. This
    ''' holds even when objInv works against the HQ connection.
    ''' </summary>
    Private objDB As New CDBUtil()
    ''' <summary>
    ''' Replaced on every request by objDB.EstablishConnection in Page_Load and closed in
    ''' Page_Unload, so it lives for exactly one request.
    ''' </summary>
    Private objCnn As New MySqlConnection

    ''' <summary>
    ''' Fills formatObject with language-specific number formats in Page_Load before any value is
    ''' rendered.
    ''' </summary>
    Private xUtilsFunc As New UtilityFunction
    ''' <summary>
    ''' Holds the MaterialQtyFormat, CurrencyFormat and QtyFormat patterns that every quantity,
    ''' price and total on the page is formatted with.
    ''' </summary>
    Private formatObject As New FormatClass
    ''' <summary>
    ''' A Decimal zero kept so empty inputs can be reset with the same format strings as real
    ''' values, e.g. Zero.ToString(CurrencyFormat).
    ''' </summary>
    Private Zero As Decimal = 0
    ''' <summary>
    ''' The template currently being worked on. Page_Load creates a fresh instance on every request,
    ''' and each LoadNewDocument call refills it through Template_LoadTemplateDetail. ShowReport,
    ''' DisableButton, UnitName and the add, update and delete calls then read or change this same
    ''' shared object.
    ''' </summary>
    Private docData As DocumentTemplate_Data
    ''' <summary>
    ''' Created in Page_Load against either the local or the remote connection. It stays Nothing
    ''' when the remote server cannot be reached, which is why the document methods test checkConHQ
    ''' before touching it.
    ''' </summary>
    Private objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Fixed to en-US so formatted numbers use the same separators whatever the server culture is.
    ''' </summary>
    Private InvC As CultureInfo
    ''' <summary>
    ''' Taken from the InvenID query value. It is passed to the inventory module constructor and to
    ''' ShowVendor.
    ''' </summary>
    Private InvId As Integer = 1   ' =1 ->HQ,    'ไม่=1 ->branch
    Private toInvID As Integer = 0
    ''' <summary>
    ''' Overwritten from the LangID query value; a missing or non-numeric value sends the user to
    ''' logout instead.
    ''' </summary>
    Private langID As Integer = 1
    Private staffID As Integer = 2
    Private staffRoleID As Integer = 2
    ''' <summary>
    ''' Number of years shown before and after the current one in the year lists. Page_Init sets it
    ''' from configuration, with 5 as the fallback.
    ''' </summary>
    Private startYearInCombo As Integer
    Private endYearInCombo As Integer
    ''' <summary>
    ''' Reused by SetLanguage for each section it loads, so after SetLanguage it still holds the
    ''' last list loaded (page 10014, section 5). CheckValidSaveDocumentTemplate reads its alert
    ''' texts from that list by index, with a built-in fallback text.
    ''' </summary>
    Private ListLangData As New List(Of Language_Data)()
    ''' <summary>
    ''' Filled only by DocumentTypeInfo, which runs on the first load, so it stays Nothing on
    ''' postbacks.
    ''' </summary>
    Private ListDocData As List(Of DocumentTemplateSetting_Data)
    ''' <summary>
    ''' Query-string tail carrying LangID, StaffID, StaffRoleID, InvenID and later headHQOrBranch.
    ''' It starts with "&amp;", so every redirect and pop-up URL appends it after its own parameters
    ''' to keep the user's context across pages.
    ''' </summary>
    Private pms_url As String = ""
    ''' <summary>
    ''' Confirmation texts loaded by SetLanguage and written into the client-side confirm() calls in
    ''' DisableButton.
    ''' </summary>
    Private msgSave As String = ""
    Private msgApprove As String = ""
    Private msgCancel As String = ""
    Private msgDelete As String = ""
    ''' <summary>
    ''' Document type from the query string, or 0 when absent. The first two CreateNewDocument
    ''' overloads use it, and SearchMaterialByCodeAndName uses it to choose the lookup for type 12.
    ''' The dropdown value is a separate source used elsewhere.
    ''' </summary>
    Private DocumentTypeID As Integer = 1
    ''' <summary>
    ''' 0 when InvenID is 1, otherwise 1. It selects the connection branch in Page_Load and is
    ''' appended to pms_url.
    ''' </summary>
    Private headHQOrBranch As Integer = 0

    ''' <summary>
    ''' Starts True and is set False only when the remote server fails the ping or the connection
    ''' attempt. Every action that needs objInv checks it first.
    ''' </summary>
    Private checkConHQ As Boolean = True
    ''' <summary>
    ''' Second helper and connection for the remote database. objCnnHQ is opened only in the branch
    ''' path, but Page_Unload closes it unconditionally, and UpdateOrderMaterial writes through it
    ''' whenever it is open.
    ''' </summary>
    Private objDBHQ As New CDBUtil()
    Private objCnnHQ As New MySqlConnection
    ''' <summary>
    ''' Server address and database name for the remote connection. They come from the first IP
    ''' connection row in online mode, otherwise from appSettings.
    ''' </summary>
    Private IPServer As String = ""
    Private DBName As String = ""
    ''' <summary>
    ''' Localized "cannot reach server" text. SetLanguage loads it before the connection check, so
    ''' it is ready for the failure paths and for the resultText of the document methods.
    ''' </summary>
    Private msgCheckHQ As String = ""
    ''' <summary>
    ''' Result of CheckRequestOnlineMode for document types 17 and 1002; forced to 0 for every other
    ''' type.
    ''' </summary>
    Private onlineMode As Integer = 1

    ''' <summary>
    ''' Captions for the position dropdown ddlorder. ShowReport uses txtRow1 for the top item,
    ''' txtRow2 for the bottom item and txtRow3 as the prefix of the between-rows items.
    ''' </summary>
    Private txtRow1 As String
    Private txtRow2 As String
    Private txtRow3 As String
#End Region

#Region "Enum"
    ''' <summary>
    ''' Tells ShowReport, SetMaterialInControl and UnitName which input caused the refresh. The
    ''' value decides where focus goes next and whether the price is re-read from the textbox;
    ''' Initail (-1) marks a plain render with no field edited.
    ''' </summary>
    Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum
#End Region

#Region "Sub and Function"
    ''' <summary>
    ''' Runs before Page_Load, so the year range is ready when ShowYear and ShowDueYear build their
    ''' lists.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, e As EventArgs) Handles Me.Init
        ' IsNumeric guards the CInt, so a missing or non-numeric setting falls back to 5 instead
        ' of throwing.
        If IsNumeric(ConfigurationManager.AppSettings("StartYearInCombo")) Then
            startYearInCombo = CInt(ConfigurationManager.AppSettings("StartYearInCombo"))
        Else
            startYearInCombo = 5
        End If
        If IsNumeric(ConfigurationManager.AppSettings("EndYearInCombo")) Then
            endYearInCombo = CInt(ConfigurationManager.AppSettings("EndYearInCombo"))
        Else
            endYearInCombo = 5
        End If
    End Sub

    ''' <summary>
    ''' Entry point for every request. It validates the query context, opens the local connection,
    ''' loads captions and formats, then picks the local or remote database for the inventory
    ''' module. On the first load only, it fills the dropdowns and dispatches on the Action query
    ''' value to load and render a template.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Unauthenticated requests skip everything and go to logout in the final Else.
        If User.Identity.IsAuthenticated Then
            Call ClsWebInventory.Documents.ClickOnceButton(Me.Page, btnSaveMaterial)
            ' A new local connection is opened on every request, including postbacks; Page_Unload
            ' closes it.
            objCnn = objDB.EstablishConnection()

            ' LangID, StaffID and StaffRoleID are mandatory. Response.Redirect with a single
            ' argument ends the response, so a missing value stops the request here.
            If Request.QueryString("LangID") IsNot Nothing And IsNumeric(Request.QueryString("LangID")) Then
                langID = CInt(Request.QueryString("LangID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffID") IsNot Nothing And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = CInt(Request.QueryString("StaffID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            If Request.QueryString("StaffRoleID") IsNot Nothing And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            Else
                Response.Redirect("../logout.aspx")
            End If

            ' DocumentTypeID is optional; 0 means none was passed.
            If Request.QueryString("DocumentTypeID") IsNot Nothing And IsNumeric(Request.QueryString("DocumentTypeID")) Then
                DocumentTypeID = CInt(Request.QueryString("DocumentTypeID"))
            Else
                DocumentTypeID = 0
            End If

            ' InvenID is copied as the raw query text, while LangID, StaffID and StaffRoleID use
            ' their parsed values.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & Request.QueryString("InvenID")

            Dim errMsg As String = ""
            Dim shops As New List(Of Shop_Data)
            Call ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, shops, errMsg)

            ' Example: InvenID=1 gives headHQOrBranch 0 and the local-only path; InvenID=5 gives 1
            ' and allows the remote connection for types 17 and 1002.
            If (Request.QueryString("InvenID") = 1) Then
                headHQOrBranch = 0
            Else
                headHQOrBranch = 1
            End If

            InvId = CInt(Request.QueryString("InvenID"))
            pms_url &= "&headHQOrBranch=" & headHQOrBranch
            docData = New DocumentTemplate_Data()
            ' SetLanguage must run before the connection check below, because the failure paths
            ' display msgCheckHQ, which SetLanguage fills.
            SetLanguage()
            ' formatObject must be filled before any ShowReport call, since every number on the
            ' page is formatted with it.
            xUtilsFunc.FormatParam(formatObject, langID, objCnn)
            InvC = New System.Globalization.CultureInfo("en-US")

            ' The document-type list is built only once. On postbacks ViewState keeps its items
            ' and the user's selection, which the checks below read.
            If Not Page.IsPostBack Then
                Call DocumentTypeInfo(langID)
            End If
            ' Only types 17 and 1002 ask the database for the online mode; every other type is
            ' treated as mode 0.
            If ddlDocumentType.SelectedValue = 17 Or ddlDocumentType.SelectedValue = 1002 Then
                onlineMode = ClsWebInventory.Documents.CheckRequestOnlineMode(objDB, objCnn, ddlDocumentType.SelectedValue)
            Else
                onlineMode = 0
            End If
            ' Case 0 always builds the module on the local connection. The other case uses a
            ' remote database only for types 17 and 1002, and the local connection for all other
            ' types.
            Select Case headHQOrBranch
                Case 0
                    objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
                    checkConHQ = True
                Case Else
                    If ddlDocumentType.SelectedValue = 17 Or ddlDocumentType.SelectedValue = 1002 Then
                        Dim ipconnection As List(Of IPConnection_Data) = New List(Of IPConnection_Data)
                        ' The list is requested with argument 1, and only its first row is read in
                        ' online mode, so online mode needs at least one row.
                        ipconnection = ClsWebInventory.Shops.GetIPConnection(objDB, objCnn, 1, errMsg)

                        If onlineMode = 1 Then
                            DBName = ipconnection(0).DatabaseName
                            IPServer = ipconnection(0).IPConnection
                        Else
                            ' With online mode off, the remote target comes from the DBName and
                            ' DBServer appSettings instead of the database row.
                            DBName = ConfigurationSettings.AppSettings("DBName")
                            IPServer = ConfigurationSettings.AppSettings("DBServer")
                        End If

                        If DBName <> "" And IPServer <> "" Then
                            Try
                                ' The host is pinged before connecting. When it does not answer,
                                ' every document button is disabled, the edit row is hidden, the
                                ' message is shown, and Page_Load exits, so none of the first-load
                                ' population below runs.
                                If ClsWebInventory.Shops.PingHost(IPServer) = True Then
                                    objCnnHQ = objDBHQ.EstablishConnection(IPServer, DBName)
                                    objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDBHQ, objCnnHQ, staffID, InvId, langID)
                                    checkConHQ = True
                                Else
                                    btnCreateDocument.Disabled = True
                                    btnSeachDocument.Disabled = True
                                    btnSave.Disabled = True
                                    btnAppove.Disabled = True
                                    btnCancelDocment.Disabled = True
                                    btnPrint.Disabled = True
                                    trEdit.Style.Add("display", "none")
                                    checkConHQ = False
                                    msgResponse.Text = msgCheckHQ
                                    Exit Sub
                                End If
                            Catch ex As Exception
                                ' A connection exception also clears checkConHQ, but Page_Load
                                ' continues. The buttons are disabled only on the first load, and
                                ' the population block below is skipped because checkConHQ is now
                                ' False.
                                msgResponse.Text = msgCheckHQ
                                checkConHQ = False
                                If Not Page.IsPostBack Then
                                    btnCreateDocument.Disabled = True
                                    btnSeachDocument.Disabled = True
                                    btnSave.Disabled = True
                                    btnAppove.Disabled = True
                                    btnCancelDocment.Disabled = True
                                    btnPrint.Disabled = True
                                End If
                            End Try
                        End If
                    Else
                        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
                    End If
            End Select
            ' First-load population. Vendor groups must exist before ShowVendor reads
            ' ddlVendorGroup.SelectedValue, which at this point is the "-- Select --" item with
            ' value "0".
            If checkConHQ = True Then
                If Not Page.IsPostBack Then
                    Call Me.ShowVendorGroup()
                    Call Me.ShowVendor(ddlVendorGroup.SelectedValue, InvId)
                    Call Me.ShowYear(0)
                    ' The from-date defaults to today. The to-date lists are set to -1, so that
                    ' value must be among the items returned by the date helpers, or assigning
                    ' SelectedValue throws.
                    RdoFromDate_DdlYear.SelectedValue = Now.Year
                    Call Me.ShowDueYear()
                    RdoToDate_DdlYear.SelectedValue = -1

                    Call Me.ShowMonth(0)
                    RdoFromDate_DdlMonth.SelectedValue = Now.Month
                    Call Me.ShowDueMonth()
                    RdoToDate_DdlMonth.SelectedValue = -1

                    Call Me.ShowDay(0)
                    RdoFromDate_DdlDay.SelectedValue = Now.Day
                    Call Me.ShowDueDay()
                    RdoToDate_DdlDay.SelectedValue = -1

                    ' Dispatch on Action: 1 loads a template for viewing, 2 shows it with the
                    ' add-material row, 3 opens a row for editing, and 4 shows a read-only view.
                    ' Every path ends with DisableButton followed by ShowReport. DisableButton
                    ' must come first because ShowReport re-enables the vendor dropdowns
                    ' afterwards.
                    If Request.QueryString("Action") IsNot Nothing Then
                        If IsNumeric(Request.QueryString("Action")) Then
                            If Request.QueryString("Action") = 1 Then          ' 1:      Load Document
                                ' Action 1 with no positive DocumentID renders the freshly
                                ' created, empty docData without loading anything.
                                If Request.QueryString("DocumentID") > 0 Then
                                    ' Success and failure render the same way here, and no error
                                    ' message is displayed for Action 1.
                                    If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), errMsg) Then
                                        Call DisableButton(docData)
                                        Call ShowReport(docData, FocusControl.Initail)
                                    Else
                                        Call DisableButton(docData)
                                        Call ShowReport(docData, FocusControl.Initail)
                                    End If
                                Else
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                End If
                            ElseIf Request.QueryString("Action") = 2 Then      ' 2:      ADD Material IN Document
                                ' Action 2 also passes OldDocumentShopID and OldDocumentID;
                                ' missing values arrive as 0 through the implicit Integer
                                ' conversion.
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), errMsg) Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                    ' When ModeEdit is present, focus is left to ShowReport;
                                    ' otherwise the cursor is placed in the material code box,
                                    ' ready for the next entry.
                                    If Not (Request.QueryString("ModeEdit") Is Nothing) Then
                                    Else
                                        txtCode.Focus()
                                    End If
                                Else
                                    msgResponse.Text = errMsg
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                End If

                            ElseIf Request.QueryString("Action") = 3 Then      ' 3:      Edit Material IN Document
                                ' Action 3 is handled only when ModeEdit is present, and it loads
                                ' without the old-document pair (passed as 0, 0).
                                If Not Request.QueryString("ModeEdit") Is Nothing Then
                                    If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), 0, 0, errMsg) Then
                                        Call DisableButton(docData)
                                        Call ShowReport(docData, FocusControl.Initail)
                                    Else
                                        msgResponse.Text = errMsg
                                        Call DisableButton(docData)
                                        Call ShowReport(docData, FocusControl.Initail)
                                    End If
                                End If
                            ElseIf Request.QueryString("Action") = 4 Then      ' 4:      Approve Document
                                If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), errMsg) Then
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)

                                    ' Approve mode hides the header and button areas, so the
                                    ' template is displayed but cannot be edited from this page.
                                    Me.xHeader.Style.Add("display", "none")
                                    Me.xButton.Style.Add("display", "none")
                                Else
                                    msgResponse.Text = errMsg
                                    Call DisableButton(docData)
                                    Call ShowReport(docData, FocusControl.Initail)
                                End If
                            End If
                        End If
                    Else
                        ' With no Action the page shows an empty, unsaved template. Which
                        ' DisableButton case applies depends on the TemplateStatus a new
                        ' DocumentTemplate_Data carries.
                        Call DisableButton(docData)
                        Call ShowReport(docData, FocusControl.Initail)
                    End If
                End If
            End If
        Else
            Response.Redirect("../logout.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Fills the from-year list. With selYear 0 every year from the helper is added; otherwise only
    ''' the matching year. For example, selYear 2024 gives a single item when the helper's list
    ''' contains 2024, and an empty list when it does not.
    ''' </summary>
    Sub ShowYear(ByVal selYear As Integer)
        RdoFromDate_DdlYear.Items.Clear()
        ' The helper builds the years from langID and the range set in Page_Init, so the visible
        ' span is startYearInCombo before to endYearInCombo after the current year.
        Dim list_date As List(Of DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
        Dim ddl As ListItem
        Dim i As Integer
        Dim j As Integer
        If list_date.Count > 0 Then
            If selYear = 0 Then
                For i = 0 To list_date.Count - 1
                    ddl = New ListItem()
                    ddl.Text = list_date(i).Text
                    ddl.Value = list_date.Item(i).Value
                    RdoFromDate_DdlYear.Items.Add(ddl)
                Next
            Else
                For j = 0 To list_date.Count - 1
                    ' Exit For stops at the first match, so at most one item is added in the
                    ' filtered mode.
                    If selYear = list_date(j).Value Then
                        ddl = New ListItem()
                        ddl.Text = list_date(j).Text
                        ddl.Value = list_date.Item(j).Value
                        RdoFromDate_DdlYear.Items.Add(ddl)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the to-year list with every year and no filter. It is cleared first, so repeated calls
    ''' do not duplicate items.
    ''' </summary>
    Sub ShowDueYear()
        RdoToDate_DdlYear.Items.Clear()
        Dim list_date As List(Of DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Year(langID, startYearInCombo, endYearInCombo)
        Dim ddl As ListItem
        If list_date.Count > 0 Then
            For i As Integer = 0 To list_date.Count - 1
                ddl = New ListItem()
                ddl.Text = list_date(i).Text
                ddl.Value = list_date.Item(i).Value
                RdoToDate_DdlYear.Items.Add(ddl)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ShowYear for months: 0 lists all of them, any other value keeps only the
    ''' month whose Value equals it.
    ''' </summary>
    Sub ShowMonth(ByVal selMonth As Integer)
        RdoFromDate_DdlMonth.Items.Clear()
        Dim list_date As List(Of DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        Dim ddl As ListItem
        Dim i As Integer
        Dim j As Integer

        If list_date.Count > 0 Then
            If selMonth = 0 Then
                For i = 0 To list_date.Count - 1
                    ddl = New ListItem()
                    ddl.Text = list_date(i).Text
                    ddl.Value = list_date.Item(i).Value
                    RdoFromDate_DdlMonth.Items.Add(ddl)
                Next
            Else
                For j = 0 To list_date.Count - 1
                    If selMonth = list_date(j).Value Then
                        ddl = New ListItem()
                        ddl.Text = list_date(j).Text
                        ddl.Value = list_date.Item(j).Value
                        RdoFromDate_DdlMonth.Items.Add(ddl)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unfiltered month list for the to-date; its -1 entry, when the helper supplies one, is what
    ''' Page_Load selects to mean "no end date".
    ''' </summary>
    Sub ShowDueMonth()
        RdoToDate_DdlMonth.Items.Clear()
        Dim list_date As List(Of DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        Dim ddl As ListItem
        If list_date.Count > 0 Then
            For i As Integer = 0 To list_date.Count - 1
                ddl = New ListItem()
                ddl.Text = list_date(i).Text
                ddl.Value = list_date.Item(i).Value
                RdoToDate_DdlMonth.Items.Add(ddl)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for days: 0 lists every day the helper returns, any other value keeps only that
    ''' day.
    ''' </summary>
    Sub ShowDay(ByVal selDay As Integer)
        RdoFromDate_DdlDay.Items.Clear()
        Dim list_date As List(Of DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        Dim ddl As ListItem
        Dim i As Integer
        Dim j As Integer
        If list_date.Count > 0 Then
            If selDay = 0 Then
                For i = 0 To list_date.Count - 1
                    ddl = New ListItem()
                    ddl.Text = list_date(i).Text
                    ddl.Value = list_date.Item(i).Value
                    RdoFromDate_DdlDay.Items.Add(ddl)
                Next
            Else
                For j = 0 To list_date.Count - 1
                    If selDay = list_date(j).Value Then
                        ddl = New ListItem()
                        ddl.Text = list_date(j).Text
                        ddl.Value = list_date.Item(j).Value
                        RdoFromDate_DdlDay.Items.Add(ddl)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unfiltered day list for the to-date, cleared before each fill.
    ''' </summary>
    Sub ShowDueDay()
        RdoToDate_DdlDay.Items.Clear()
        Dim list_date As List(Of DropDownListDate_Data) = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        Dim ddl As ListItem
        If list_date.Count > 0 Then
            For i As Integer = 0 To list_date.Count - 1
                ddl = New ListItem()
                ddl.Text = list_date(i).Text
                ddl.Value = list_date.Item(i).Value
                RdoToDate_DdlDay.Items.Add(ddl)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads localized captions from Resources\Language02.xml under the application root.
    ''' ListLangInfo is called for page 10014, sections 1, 2, 3 and 5, and page 10005, section 5,
    ''' and each returned list is read by fixed index. An exception stops the assignments at that
    ''' point, and the empty Catch leaves later captions at their markup values and later message
    ''' fields empty.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim langFile As String
            langFile = "Language02.xml"

            Dim LangPath As String = Request.PhysicalApplicationPath
            LangPath &= "\Resources\"
            LangPath &= langFile


            ' Section 1 holds the button captions; indices 3, 5 and 9 are not read here.
            ListLangData = ListLangInfo(10014, 1, -1, langID, LangPath)
            btnCreateDocument.InnerText = ListLangData(0).Lang
            btnSeachDocument.InnerText = ListLangData(1).Lang
            btnSave.InnerText = ListLangData(2).Lang
            btnCancelDocment.InnerText = ListLangData(4).Lang
            btnSaveMaterial.InnerText = ListLangData(6).Lang
            btnCancelMaterial.InnerText = ListLangData(7).Lang
            btnDelete.InnerText = ListLangData(8).Lang
            btnBackToDocument.InnerHtml = ListLangData(10).Lang


            ' Section 2 holds the field labels. Indices 13 to 15 become the ddlorder captions, and
            ' index 6 labels the document type.
            ListLangData = ListLangInfo(10014, 2, -1, langID, LangPath)

            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lt.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(7).Lang
            lb8.Text = ListLangData(8).Lang
            Lb9.Text = ListLangData(9).Lang
            Lb10.Text = ListLangData(10).Lang

            btnApplyToShop.InnerHtml = ListLangData(11).Lang

            txtRow1 = ListLangData(13).Lang
            txtRow2 = ListLangData(14).Lang
            txtRow3 = ListLangData(15).Lang

            LbDocumentType.Text = ListLangData(6).Lang

            ' Section 3 holds the column headers of the detail table.
            ListLangData = ListLangInfo(10014, 3, -1, langID, LangPath)

            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang
            lh3.Text = ListLangData(2).Lang
            lh4.Text = ListLangData(3).Lang
            lh5.Text = ListLangData(4).Lang
            lh6.Text = ListLangData(5).Lang
            lh7.Text = ListLangData(6).Lang
            lh8.Text = ListLangData(7).Lang
            lh9.Text = ListLangData(8).Lang

            ' The connection-failure text is taken from another page's section (10005), index 4.
            ListLangData = ListLangInfo(10005, 5, -1, langID, LangPath)
            msgCheckHQ = ListLangData(4).Lang

            ' This list stays in ListLangData afterwards. Its entries 0 to 3 become confirm texts
            ' placed inside single quotes in DisableButton's scripts, and entries 4 to 7 supply
            ' the validation alerts.
            ListLangData = ListLangInfo(10014, 5, -1, langID, LangPath)
            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Renders one template into the page: status label, vendor selection, header fields, date
    ''' dropdowns, action buttons, position dropdown, the detail rows as HTML, totals and footer.
    ''' When a row is being edited, or a material came back from the search pop-up, it also fills
    ''' the entry controls. Callers run DisableButton first and this method second.
    ''' </summary>
    Sub ShowReport(ByVal objDocData As DocumentTemplate_Data, ByVal actionBy As FocusControl)
        Dim sbRows As System.Text.StringBuilder
        Dim sbRows2 As System.Text.StringBuilder
        Dim sbFooter As System.Text.StringBuilder
        ' Toggles between the row1 and row0 classes. It is shared by both row builders, so
        ' striping continues across the split around the edit row.
        Dim counter As Integer = 0
        ' DocDetailID of the row being edited, taken from the query in ModeEdit. It is set to -1
        ' when a material comes back from the search pop-up on an initial render.
        Dim selIndex As Integer = 0
        Dim styleText As String = ""
        Dim isChecked As Boolean = False
        Dim msgText As String = ""
        Dim materialCode As String = ""
        Dim unitID As Integer = 0
        Dim materialVatType As Integer = 0
        Dim materialAmount As Decimal = 0
        Dim materialPricePerUnit As Decimal = 0
        Dim materialDiscount As Decimal = 0
        Dim materialTotal As Decimal = 0
        Dim order As Integer = 0
        Dim discountPercent As Boolean = False
        ' Rows are routed by this flag. While it is 0, rows go to sbRows (rendered above the edit
        ' inputs). After the edited row sets it to -1, later rows go to sbRows2 (rendered below).
        ' With no edited row, every row lands in sbRows.
        Dim ddlIndex As Integer = 0

        ' Discount mode value 2 means the discount is a percentage; it is passed to
        ' CalculateMaterialTotalPrice.
        If Me.ddlDiscount.SelectedValue = 2 Then discountPercent = True
        ' Both branches enable the vendor dropdowns. Because this runs after DisableButton, it
        ' undoes the disabling DisableButton applies for statuses 0 and -1.
        If docData.DocumentType = 1 Or docData.DocumentType = 39 Then
            Me.ddlVendorGroup.Enabled = True
            Me.ddlVendor.Enabled = True
        Else
            Me.ddlVendorGroup.Enabled = True
            Me.ddlVendor.Enabled = True
        End If

        ' Status -1 shows "-". Any other status is looked up in the localized status list; with no
        ' match, the label keeps its previous text.
        If objDocData.TemplateStatus = -1 Then
            lbDocumentStatus.Text = "-"
        Else
            Dim listDocumentStatus As List(Of ListItem_Data)
            listDocumentStatus = ClsWebInventory.Documents.Status(langID)

            If listDocumentStatus.Count > 0 Then
                For s As Integer = 0 To listDocumentStatus.Count - 1
                    If listDocumentStatus(s).Value = objDocData.TemplateStatus Then
                        lbDocumentStatus.Text = listDocumentStatus(s).Text
                        Exit For
                    End If
                Next
            End If
        End If

        ' A vendorGroupID in the query, set on return from the vendor pop-up, overrides the group
        ' and vendor stored on the template. In both cases GetDefaultVAT then copies that vendor's
        ' default tax type into the VAT dropdowns.
        If Not Request.QueryString("vendorGroupID") Is Nothing Then
            ddlVendorGroup.SelectedValue = Request.QueryString("vendorGroupID")
            Call Me.ShowVendor(Request.QueryString("vendorGroupID"), InvId)
            ddlVendor.SelectedValue = Request.QueryString("vendorID")
            GetDefaultVAT()
        Else
            If objDocData.VendorGroupID > 0 Then
                ddlVendorGroup.SelectedValue = objDocData.VendorGroupID
                Call Me.ShowVendor(objDocData.VendorGroupID, InvId)
                ddlVendor.SelectedValue = objDocData.VendorID
                GetDefaultVAT()
            End If
        End If

        Dim docSetting As DocumentTemplateSetting_Data
        ' The per-type setting drives the whole layout. UsePrice 1 shows price, unit and VAT
        ' columns; any other value shows quantity and unit only. MaxLenTemplatecode limits the
        ' code box.
        docSetting = ClsWebInventory.Documents.GetDocumentTemplateSettingForDocumentType(objDB, objCnn, objDocData.DocumentType, langID)

        ' Hidden field exposing UsePrice to the page markup.
        UsePriceSetting.Value = docSetting.UsePrice
        Call Me.SetMaxLenTemplateCode(docSetting.MaxLenTemplatecode)

        txtTemplateName.Text = objDocData.TemplateName
        txtTemplateCode.Text = objDocData.TemplateCode
        txtNote.Text = objDocData.TemplateNote

        If ddlDocumentType.Items.Count > 0 Then
            ddlDocumentType.SelectedValue = objDocData.DocumentType
        End If

        ' Comparing with Nothing compares with DateTime.MinValue, so an unset FromDate selects -1
        ' in all three lists. A stored year of 2000 is displayed as the current year; for example
        ' 15/03/2000 shows as 15 March of this year.
        If objDocData.FromDate < Nothing Or objDocData.FromDate = Nothing Then
            RdoFromDate_DdlDay.SelectedValue = -1
            RdoFromDate_DdlMonth.SelectedValue = -1
            RdoFromDate_DdlYear.SelectedValue = -1
        Else
            RdoFromDate_DdlDay.SelectedValue = objDocData.FromDate.Day
            RdoFromDate_DdlMonth.SelectedValue = objDocData.FromDate.Month
            If (objDocData.FromDate.Year = 2000) Then
                RdoFromDate_DdlYear.SelectedValue = Now.Year
            Else
                RdoFromDate_DdlYear.SelectedValue = objDocData.FromDate.Year
            End If

        End If

        ' A ToDate in year 9999 or later, or an unset one, is displayed as "no end date" (-1 in
        ' all three lists).
        If (objDocData.ToDate.Year >= 9999) Or (objDocData.ToDate = Nothing) Then
            RdoToDate_DdlDay.SelectedValue = -1
            RdoToDate_DdlMonth.SelectedValue = -1
            RdoToDate_DdlYear.SelectedValue = -1
        Else
            RdoToDate_DdlDay.SelectedValue = objDocData.ToDate.Day
            RdoToDate_DdlMonth.SelectedValue = objDocData.ToDate.Month
            RdoToDate_DdlYear.SelectedValue = objDocData.ToDate.Year
        End If

        ' Action 3 shows Cancel and hides Delete while a row is being edited; Action 2 and any
        ' other Action value show Save and Delete.
        If Not Request.QueryString("Action") Is Nothing Then
            If Request.QueryString("Action") = 2 Then
                Me.btnSaveMaterial.Visible = True
                Me.btnDelete.Visible = True
                Me.btnCancelMaterial.Visible = False
            ElseIf Request.QueryString("Action") = 3 Then
                Me.btnSaveMaterial.Visible = True
                Me.btnDelete.Visible = False
                Me.btnCancelMaterial.Visible = True
            Else
                Me.btnSaveMaterial.Visible = True
                Me.btnDelete.Visible = True
                Me.btnCancelMaterial.Visible = False
            End If
        End If

        ' Header checkbox with class chks_11, next to the per-row checkboxes of class chks_12.
        chk.InnerHtml = " <input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11"">"
        ' The "..." button opens SearchMaterials.aspx with the current Action, the template ids
        ' from the hidden fields, the document type and pms_url. The pop-up can return with
        ' selMaterial and MaterialCode. When the remote server is unreachable, a disabled button
        ' is rendered instead.
        If checkConHQ Then
            bts.InnerHtml = "<button id=""btnSearchMaterial"" type=""button"" runat=""server"" style=""width: 100%;"" onclick=""JavaScript: newWindow = window.open( '../Inventory/SearchMaterials.aspx?Action=" & Request.QueryString("Action") & "&RequestFormID=DocumentTemplate&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&DocumentTypeID=" & docData.DocumentType & pms_url & "&from=docTemplate', '', 'width=900,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"">...</button>"
        Else
            bts.InnerHtml = "<button id=""btnSearchMaterial"" type=""button"" runat=""server"" style=""width: 100%;"" disabled=""disabled"">...</button>"
        End If

        ' Delete is enabled only when the template has at least one detail row.
        If objDocData.TemplateDetailList.Count > 0 Then
            Me.btnDelete.Disabled = False
        Else
            Me.btnDelete.Disabled = True
        End If


        sbRows2 = New System.Text.StringBuilder()
        sbRows = New System.Text.StringBuilder()

        ' Each ddlorder item value encodes "sortKey-flag[-ordering]": "10-1" is the top,
        ' "(i+2)*10-2-<row ordering>" follows row i, and "(n+2)*10-3" is the bottom. For two rows
        ' with orderings 10 and 20 the values are "10-1", "20-2-10", "30-2-20" and "40-3", and
        ' "40-3" is preselected. btnSaveMaterial_ServerClick decodes these values.
        ddlorder.Items.Clear()
        ddlorder.Items.Insert(0, txtRow1)
        ddlorder.Items(0).Value = 10 & "-" & 1

        If objDocData.TemplateDetailList.Count > 0 Then
            For i As Integer = 0 To objDocData.TemplateDetailList.Count - 1

                ' Captions read txtRow3 followed by "1-2", "2-3" and so on, naming the gap between
                ' two consecutive rows by their 1-based numbers.
                ddlorder.Items.Insert(i + 1, txtRow3 & i + 1 & "-" & i + 2)
                ddlorder.Items(i + 1).Value = (i + 2) * 10 & "-" & 2 & "-" & objDocData.TemplateDetailList(i).DocDetailOrdering

            Next
            ddlorder.Items.Insert(objDocData.TemplateDetailList.Count + 1, txtRow2)
            ddlorder.Items(objDocData.TemplateDetailList.Count + 1).Value = (objDocData.TemplateDetailList.Count + 2) * 10 & "-" & 3
            ddlorder.SelectedValue = (objDocData.TemplateDetailList.Count + 2) * 10 & "-" & 3

            ' On the initial render after a search pop-up, no row is put into edit mode (selIndex
            ' -1). Otherwise ModeEdit requires a numeric DocDetailID in the query, since CInt
            ' throws on a missing one.
            If Not (Request.QueryString("selMaterial") Is Nothing) Then
                Select Case actionBy
                    Case FocusControl.Initail
                        selIndex = -1
                    Case Else
                        If Not Request.QueryString("ModeEdit") Is Nothing Then selIndex = CInt(Request.QueryString("DocDetailID"))
                End Select
            Else
                If Not Request.QueryString("ModeEdit") Is Nothing Then selIndex = CInt(Request.QueryString("DocDetailID"))
            End If

            For i As Integer = 0 To objDocData.TemplateDetailList.Count - 1

                ' The edited row is not rendered as a table row. Its values are captured for the
                ' entry controls, and its list position is stored in hdfIndexList for
                ' UpdateMaterialInDocDetial.
                If selIndex = objDocData.TemplateDetailList(i).DocDetailID Then
                    isChecked = True
                    materialCode = objDocData.TemplateDetailList(i).MaterialCode
                    unitID = objDocData.TemplateDetailList(i).UnitID
                    materialVatType = objDocData.TemplateDetailList(i).MaterialVATType
                    materialAmount = objDocData.TemplateDetailList(i).Amount
                    materialPricePerUnit = objDocData.TemplateDetailList(i).PricePerUnit
                    materialDiscount = objDocData.TemplateDetailList(i).MaterialDiscount
                    materialTotal = objDocData.TemplateDetailList(i).MaterialNetPrice
                    order = objDocData.TemplateDetailList(i).DocDetailOrdering

                    ddlIndex = -1
                    hdfIndexList.Value = i

                    ' Column hiding: UsePrice 1 hides only the discount, total and summary parts,
                    ' while any other value also hides the price-per-unit and VAT cells. The same
                    ' styles are re-added for every row, which has no further effect.
                    Select Case docSetting.UsePrice
                        Case 1
                            thDiscount.Style.Add("display", "none")
                            thTotal.Style.Add("display", "none")
                            tdtxtDiscount.Style.Add("display", "none")
                            tdTotal.Style.Add("display", "none")
                            trNetPrice.Style.Add("display", "none")
                            trDiscount.Style.Add("display", "none")
                            trTotalVAT.Style.Add("display", "none")
                            trSubTotal.Style.Add("display", "none")

                            trGrandTotal.Style.Add("display", "none")
                        Case Else
                            thDiscount.Style.Add("display", "none")
                            thVAT.Style.Add("display", "none")
                            thTotal.Style.Add("display", "none")

                            tdPricePerUnit.Style.Add("display", "none")
                            tdtxtDiscount.Style.Add("display", "none")
                            tdddlVAT.Style.Add("display", "none")
                            tdTotal.Style.Add("display", "none")
                            trNetPrice.Style.Add("display", "none")
                            trDiscount.Style.Add("display", "none")
                            trTotalVAT.Style.Add("display", "none")
                            trSubTotal.Style.Add("display", "none")

                            trGrandTotal.Style.Add("display", "none")
                    End Select
                ElseIf ddlIndex > -1 Then
                    If counter = 0 Then
                        sbRows.Append("<tr class=""row1""" & styleText & ">")
                        counter = 1
                    Else
                        sbRows.Append("<tr class=""row0""" & styleText & ">")
                        counter = 0
                    End If

                    ' Shows a 1-based row number, so list index 0 is displayed as 1.
                    sbRows.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")

                    ' Every row checkbox is named chk and carries the DocDetailID, so
                    ' btnDelete_ServerClick receives the checked ids as one comma-joined form
                    ' value.
                    sbRows.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & objDocData.TemplateDetailList(i).DocDetailID & """></td>")
                    ' Only templates in status 1 link the code to edit mode. The link's
                    ' DocDetailOrdering equals this row's ddlorder value, so the edit view
                    ' preselects the row's current position.
                    If objDocData.TemplateStatus = 1 Then
                        sbRows.Append("<td style=""text-align:left;""><a href=""DocumentTemplate.aspx?Action=3&ModeEdit=1&DocDetailID=" & objDocData.TemplateDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&DocDetailOrdering=" & (i + 2) * 10 & "-" & 2 & "-" & objDocData.TemplateDetailList(i).DocDetailOrdering & pms_url & """>" + HttpUtility.HtmlEncode(objDocData.TemplateDetailList(i).MaterialCode) + "</a></td>")
                    Else
                        sbRows.Append("<td style=""text-align:left;"">" + HttpUtility.HtmlEncode(objDocData.TemplateDetailList(i).MaterialCode) + "</td>")
                    End If


                    sbRows.Append(" <td style=""text-align:left;"">" + HttpUtility.HtmlEncode(objDocData.TemplateDetailList(i).MaterialName) + "</td>")

                    Select Case docSetting.UsePrice
                        Case 1
                            ' Price layout: quantity in MaterialQtyFormat, price in
                            ' CurrencyFormat, then unit, then a VAT letter. VAT type 0 shows N, 1
                            ' shows E and 2 shows V; any other type adds no VAT cell.
                            sbRows.Append("<td style=""text-align:center;"">" + objDocData.TemplateDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) + "</td>")
                            sbRows.Append("<td style=""text-align:right;"">" + objDocData.TemplateDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) + "</td>")
                            sbRows.Append("<td style=""text-align:left;"">" + objDocData.TemplateDetailList(i).UnitName + "</td>")
                            Select Case objDocData.TemplateDetailList(i).MaterialVATType
                                Case 0
                                    sbRows.Append("<td style=""text-align:center;"">N</td>")
                                Case 1
                                    sbRows.Append("<td style=""text-align:center;"">E</td>")
                                Case 2
                                    sbRows.Append("<td style=""text-align:center;"">V</td>")
                            End Select
                            sbRows.Append("<td style=""text-align:center;""></td>")
                            thDiscount.Style.Add("display", "none")
                            thTotal.Style.Add("display", "none")
                            tdtxtDiscount.Style.Add("display", "none")
                            tdTotal.Style.Add("display", "none")
                            trNetPrice.Style.Add("display", "none")
                            trDiscount.Style.Add("display", "none")
                            trTotalVAT.Style.Add("display", "none")
                            trSubTotal.Style.Add("display", "none")

                            trGrandTotal.Style.Add("display", "none")
                        Case Else
                            ' Quantity-only layout: amount, unit and an empty cell, with price,
                            ' VAT, discount and totals hidden.
                            sbRows.Append("<td style=""text-align:center;"">" + objDocData.TemplateDetailList(i).Amount.ToString(formatObject.CurrencyFormat, InvC) + "</td>")
                            sbRows.Append("<td style=""text-align:left;"">" + objDocData.TemplateDetailList(i).UnitName + "</td>")
                            sbRows.Append("<td style=""text-align:center;""></td>")
                            thPricePerUnit.Style.Add("display", "none")
                            thDiscount.Style.Add("display", "none")
                            thVAT.Style.Add("display", "none")
                            thTotal.Style.Add("display", "none")

                            tdPricePerUnit.Style.Add("display", "none")
                            tdtxtDiscount.Style.Add("display", "none")
                            tdddlVAT.Style.Add("display", "none")
                            tdTotal.Style.Add("display", "none")
                            trNetPrice.Style.Add("display", "none")
                            trDiscount.Style.Add("display", "none")
                            trTotalVAT.Style.Add("display", "none")
                            trSubTotal.Style.Add("display", "none")

                            trGrandTotal.Style.Add("display", "none")
                    End Select

                    ' Closing empty cell keeps the row's cell count matching the header.
                    sbRows.Append("<td>")

                    sbRows.Append("</td>")
                    sbRows.Append("</tr>")

                Else

                    ' Rows after the edited row go to the second builder with the same markup, so
                    ' the page shows them below the entry inputs.
                    If counter = 0 Then
                        sbRows2.Append("<tr class=""row1""" & styleText & ">")
                        counter = 1
                    Else
                        sbRows2.Append("<tr class=""row0""" & styleText & ">")
                        counter = 0
                    End If
                    sbRows2.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")

                    sbRows2.Append("<td style=""text-align:center;""><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & objDocData.TemplateDetailList(i).DocDetailID & """></td>")
                    If objDocData.TemplateStatus = 1 Then
                        sbRows2.Append("<td style=""text-align:left;""><a href=""DocumentTemplate.aspx?Action=3&ModeEdit=1&DocDetailID=" & objDocData.TemplateDetailList(i).DocDetailID & "&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&DocDetailOrdering=" & (i + 2) * 10 & "-" & 2 & "-" & objDocData.TemplateDetailList(i).DocDetailOrdering & pms_url & """>" + HttpUtility.HtmlEncode(objDocData.TemplateDetailList(i).MaterialCode) + "</a></td>")
                    Else
                        sbRows2.Append("<td style=""text-align:left;"">" + HttpUtility.HtmlEncode(objDocData.TemplateDetailList(i).MaterialCode) + "</td>")
                    End If


                    sbRows2.Append(" <td style=""text-align:left;"">" + HttpUtility.HtmlEncode(objDocData.TemplateDetailList(i).MaterialName) + "</td>")

                    Select Case docSetting.UsePrice
                        Case 1
                            sbRows2.Append("<td style=""text-align:center;"">" + objDocData.TemplateDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) + "</td>")
                            sbRows2.Append("<td style=""text-align:right;"">" + objDocData.TemplateDetailList(i).PricePerUnit.ToString(formatObject.CurrencyFormat, InvC) + "</td>")
                            sbRows2.Append("<td style=""text-align:left;"">" + objDocData.TemplateDetailList(i).UnitName + "</td>")
                            Select Case objDocData.TemplateDetailList(i).MaterialVATType
                                Case 0
                                    sbRows2.Append("<td style=""text-align:center;"">N</td>")
                                Case 1
                                    sbRows2.Append("<td style=""text-align:center;"">E</td>")
                                Case 2
                                    sbRows2.Append("<td style=""text-align:center;"">V</td>")
                            End Select
                            sbRows2.Append("<td style=""text-align:center;""></td>")
                            thDiscount.Style.Add("display", "none")
                            thTotal.Style.Add("display", "none")
                            tdtxtDiscount.Style.Add("display", "none")
                            tdTotal.Style.Add("display", "none")
                            trNetPrice.Style.Add("display", "none")
                            trDiscount.Style.Add("display", "none")
                            trTotalVAT.Style.Add("display", "none")
                            trSubTotal.Style.Add("display", "none")

                            trGrandTotal.Style.Add("display", "none")
                        Case Else
                            sbRows2.Append("<td style=""text-align:center;"">" + objDocData.TemplateDetailList(i).Amount.ToString(formatObject.MaterialQtyFormat, InvC) + "</td>")
                            sbRows2.Append("<td style=""text-align:left;"">" + objDocData.TemplateDetailList(i).UnitName + "</td>")
                            sbRows2.Append("<td style=""text-align:center;""></td>")
                            thPricePerUnit.Style.Add("display", "none")
                            thDiscount.Style.Add("display", "none")
                            thVAT.Style.Add("display", "none")
                            thTotal.Style.Add("display", "none")

                            tdPricePerUnit.Style.Add("display", "none")
                            tdtxtDiscount.Style.Add("display", "none")
                            tdddlVAT.Style.Add("display", "none")
                            tdTotal.Style.Add("display", "none")
                            trNetPrice.Style.Add("display", "none")
                            trDiscount.Style.Add("display", "none")
                            trTotalVAT.Style.Add("display", "none")
                            trSubTotal.Style.Add("display", "none")

                            trGrandTotal.Style.Add("display", "none")
                    End Select

                    sbRows2.Append("<td>")

                    sbRows2.Append("</td>")
                    sbRows2.Append("</tr>")

                End If

            Next

        Else

            ' With no detail rows only the column layout is applied, and both row literals become
            ' empty.
            Select Case docSetting.UsePrice
                Case 1
                    thDiscount.Style.Add("display", "none")
                    thTotal.Style.Add("display", "none")
                    tdtxtDiscount.Style.Add("display", "none")
                    tdTotal.Style.Add("display", "none")
                    trNetPrice.Style.Add("display", "none")
                    trDiscount.Style.Add("display", "none")
                    trTotalVAT.Style.Add("display", "none")
                    trSubTotal.Style.Add("display", "none")

                    trGrandTotal.Style.Add("display", "none")
                Case Else
                    thPricePerUnit.Style.Add("display", "none")
                    thDiscount.Style.Add("display", "none")
                    thVAT.Style.Add("display", "none")
                    thTotal.Style.Add("display", "none")

                    tdPricePerUnit.Style.Add("display", "none")
                    tdtxtDiscount.Style.Add("display", "none")
                    tdddlVAT.Style.Add("display", "none")
                    tdTotal.Style.Add("display", "none")
                    trNetPrice.Style.Add("display", "none")
                    trDiscount.Style.Add("display", "none")
                    trTotalVAT.Style.Add("display", "none")
                    trSubTotal.Style.Add("display", "none")

                    trGrandTotal.Style.Add("display", "none")
            End Select

        End If

        ' Raw HTML is assigned to the literals; material codes and names were HTML-encoded while
        ' the rows were built.
        tr1.Text = sbRows.ToString()
        tr2.Text = sbRows2.ToString()

        ' Summary totals are written only for status 1 and above; otherwise the labels keep their
        ' markup text.
        If objDocData.TemplateStatus >= 1 Then
            lbSubTotal.Text = objDocData.DocSummary.SubTotal.ToString(formatObject.CurrencyFormat, InvC)
            lbDiscount.Text = objDocData.DocSummary.Discount.ToString(formatObject.CurrencyFormat, InvC)
            lbNetPrice.Text = objDocData.DocSummary.NetPrice.ToString(formatObject.CurrencyFormat, InvC)
            lbTotalVAT.Text = objDocData.DocSummary.TotalVAT.ToString(formatObject.CurrencyFormat, InvC)
            lbGrandTotal.Text = objDocData.DocSummary.GrandTotal.ToString(formatObject.CurrencyFormat, InvC)
        End If

        sbFooter = New System.Text.StringBuilder()
        sbFooter.Append("<tfoot>")
        sbFooter.Append("<tr style=""height:25px;"">")
        ' The footer spans 12 columns in the price layout and 8 in the quantity-only layout.
        Select Case docSetting.UsePrice
            Case 1
                sbFooter.Append("<td colspan=""12"">")
            Case Else
                sbFooter.Append("<td colspan=""8"">")
        End Select

        sbFooter.Append("<div class=""pagination"">")
        ' Creator, updater and canceller names are looked up only for positive staff ids.
        ' StaffInfo returns an empty name when the lookup fails.
        If objDocData.InsertStaffID > 0 Then
            sbFooter.Append("<span style=""font-weight : bold;"">Created by: </span><span>" + StaffInfo(objDocData.InsertStaffID) + "</span> &nbsp;&nbsp;")
        End If

        If objDocData.UpdateStaffID > 0 Then
            sbFooter.Append("<span style=""font-weight : bold;"">Updated by: </span><span>" + StaffInfo(objDocData.UpdateStaffID) + "</span> &nbsp;&nbsp;")
        End If

        If objDocData.CancelStaffID > 0 Then
            sbFooter.Append("<span style=""font-weight : bold;"">Cancel by: </span><span>" + StaffInfo(objDocData.CancelStaffID) + "</span> &nbsp;&nbsp;")
        End If

        sbFooter.Append("</div>")
        sbFooter.Append("</td>")
        sbFooter.Append("</tr>")
        sbFooter.Append("</tfoot>")

        ' The entry row is hidden unless the template is in status 1, so only templates in that
        ' state can receive new or edited materials.
        If docData.TemplateStatus <> 1 Then
            trEdit.Style.Add("display", "none")
        End If

        ft.Text = sbFooter.ToString()
        ' Edit mode. The stored material is looked up again by code, and the entry controls are
        ' filled only if it is still found.
        If isChecked Then
            ' In Action 3 the position dropdown is set back to the value carried in the edit link.
            If Request.QueryString("action") = 3 Then
                ddlorder.SelectedValue = Request.QueryString("DocDetailOrdering")
            End If
            Dim materialResult As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(docData, materialCode, msgText)

            If materialResult.Count > 0 Then
                Me.btnSaveMaterial.Disabled = False
                txtCode.Text = materialCode
                txtAmount.Text = materialAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                lbMaterialName.Text = HttpUtility.HtmlEncode(materialResult(0).MaterialName)
                lbMaterialName.ForeColor = Drawing.Color.Black
                txtDiscount.Text = materialDiscount.ToString(formatObject.CurrencyFormat, InvC)

                ' Passing FocusControl.Price and the stored unit makes UnitName select that unit
                ' and write its default price into txtPricePerUnit.
                Call UnitName(docData, FocusControl.Price, selIndex, materialResult(0).MaterialID, unitID, Request.QueryString("DocumentShopID"))
                txtDiscount.Text = materialDiscount.ToString(formatObject.CurrencyFormat, InvC)
                ddlVAT.SelectedValue = materialVatType
                txtOrder.Text = order

                ' After an Amount, Price, Discount or VAT change, the total is recomputed from
                ' txtPricePerUnit as it stands after UnitName. On an initial render, the stored
                ' price is written back and the total is computed from stored values.
                Select Case actionBy
                    Case FocusControl.Amount, FocusControl.Price, FocusControl.Discount, FocusControl.VAT
                        materialPricePerUnit = CDec(txtPricePerUnit.Text)
                        materialTotal = objInv.CalculateMaterialTotalPrice(materialAmount, materialPricePerUnit, materialDiscount, discountPercent, materialVatType)
                    Case Else
                        txtPricePerUnit.Text = materialPricePerUnit
                        materialTotal = objInv.CalculateMaterialTotalPrice(materialAmount, materialPricePerUnit, materialDiscount, discountPercent, materialVatType)
                End Select

                lbTotal.Text = materialTotal.ToString(formatObject.CurrencyFormat, InvC)
            End If

            ' Focus moves to the next input: Amount to price, Price to discount, Discount to the
            ' discount-mode list, the discount mode to VAT, VAT to Save (only for Action 2 or 3),
            ' and Unit to discount.
            Select Case actionBy
                Case FocusControl.Amount
                    txtPricePerUnit.Focus()
                Case FocusControl.Price
                    txtDiscount.Focus()
                Case FocusControl.Discount
                    ddlDiscount.Focus()
                Case FocusControl.isDiscount
                    ddlVAT.Focus()
                Case FocusControl.VAT
                    If Not Request.QueryString("Action") Is Nothing Then
                        If Request.QueryString("Action") = 2 Then
                            btnSaveMaterial.Focus()
                        ElseIf Request.QueryString("Action") = 3 Then
                            btnSaveMaterial.Focus()
                        End If
                    End If
                Case FocusControl.Unit
                    txtDiscount.Focus()
            End Select
        Else
            ' Return from the search pop-up on an initial render. The picked code is looked up,
            ' and the entry row gets its name, AddAmount quantity, zero discount, the material's
            ' tax type, its default unit and price, position 0 and a computed total. When the code
            ' is not found, the row shows "No Data" and Save is disabled.
            If Not (Request.QueryString("selMaterial") Is Nothing) And actionBy = FocusControl.Initail Then
                Dim materialResult As List(Of ListMaterialDetail_Data) = SearchMaterialByCodeAndName(docData, Request.QueryString("MaterialCode"), msgText)
                If materialResult.Count > 0 Then
                    Me.btnSaveMaterial.Disabled = False
                    txtCode.Text = Request.QueryString("MaterialCode")
                    lbMaterialName.Text = HttpUtility.HtmlEncode(materialResult(0).MaterialName)
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    txtAmount.Text = materialResult(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    ddlVAT.SelectedValue = materialResult(0).MaterialTaxType

                    Call UnitName(docData, FocusControl.Code, selIndex, materialResult(0).MaterialID, -1, Request.QueryString("DocumentShopID"))
                    txtOrder.Text = Zero.ToString(formatObject.QtyFormat, InvC)

                    ' IsNumeric guards each conversion, so text that is not a number leaves the
                    ' matching value at 0 for the total.
                    If IsNumeric(txtAmount.Text) Then materialAmount = txtAmount.Text
                    If IsNumeric(txtPricePerUnit.Text) Then materialPricePerUnit = txtPricePerUnit.Text
                    If IsNumeric(txtDiscount.Text) Then materialDiscount = txtDiscount.Text
                    ddlVAT.SelectedValue = materialResult(0).MaterialTaxType
                    materialTotal = objInv.CalculateMaterialTotalPrice(materialAmount, materialPricePerUnit, materialDiscount, discountPercent, materialResult(0).MaterialTaxType)
                    lbTotal.Text = materialTotal.ToString(formatObject.CurrencyFormat, InvC)
                Else
                    Me.btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    txtCode.Focus()
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    UnitName(docData, FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                    lbTotal.Text = ""
                    txtDiscount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtPricePerUnit.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtOrder.Text = Zero.ToString(formatObject.QtyFormat, InvC)
                End If
                ' GetDefaultVAT runs after ddlVAT was set to the material's tax type, so when a
                ' vendor with a DefaultTaxType column is selected, the vendor's tax type replaces
                ' it. Exit Sub skips the focus handling below.
                GetDefaultVAT()
                Exit Sub
            Else
                ' No row is being edited and nothing came from the pop-up, so only focus follows
                ' the triggering control.
                Select Case actionBy
                    Case FocusControl.Amount
                        txtPricePerUnit.Focus()
                    Case FocusControl.Price
                        txtDiscount.Focus()
                    Case FocusControl.Discount
                        ddlDiscount.Focus()
                    Case FocusControl.isDiscount
                        ddlVAT.Focus()
                    Case FocusControl.VAT
                        If Not Request.QueryString("Action") Is Nothing Then
                            If Request.QueryString("Action") = 2 Then
                                btnSaveMaterial.Focus()
                            ElseIf Request.QueryString("Action") = 3 Then
                                btnSaveMaterial.Focus()
                            End If
                        End If
                    Case FocusControl.Unit
                        txtDiscount.Focus()
                    Case Else
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attaches confirm prompts to Save, Approve, Cancel and Delete, then sets which buttons and
    ''' fields are usable according to TemplateStatus. Any status not listed leaves the controls as
    ''' the markup defines them.
    ''' </summary>
    Sub DisableButton(ByVal docData As DocumentTemplate_Data)
        ' When the user declines, the handler returns false, which stops the button's postback.
        btnSave.Attributes("onclick") = "if (! confirm('" + msgSave + "')) return false;"
        btnAppove.Attributes("onclick") = "if (! confirm('" + msgApprove + "')) return false;"
        btnCancelDocment.Attributes("onclick") = "if (! confirm('" + msgCancel + "')) return false;"
        btnDelete.Attributes("onclick") = "if (! confirm('" + msgDelete + "')) return false;"
        Select Case docData.TemplateStatus
            ' Status 0: Create and Search stay available while every document action is off. The
            ' vendor and date dropdowns are disabled here, but ShowReport re-enables the vendor
            ' dropdowns when it runs next.
            Case 0               ' Document Create
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True
                btnApplyToShop.Disabled = True

                txtTemplateCode.ReadOnly = False
                txtTemplateName.ReadOnly = False
                txtNote.ReadOnly = False
                btnSearchVendor.Style.Add("display", "none")

                btnBackToDocument.Style.Add("display", "none")

                ddlVendorGroup.Enabled = False
                ddlVendor.Enabled = False
                RdoFromDate_DdlDay.Enabled = False
                RdoFromDate_DdlMonth.Enabled = False
                RdoFromDate_DdlYear.Enabled = False
                RdoToDate_DdlDay.Enabled = False
                RdoToDate_DdlMonth.Enabled = False
                RdoToDate_DdlYear.Enabled = False

                ddlvendorvattype.Enabled = False

            Case -1                ' Document All
                ' Create is offered only when the remote check passed and the module reports the
                ' staff may create documents. AndAlso skips the module when checkConHQ is False.
                If checkConHQ AndAlso objInv.StaffCanPODocument Then
                    btnCreateDocument.Disabled = False
                Else
                    btnCreateDocument.Disabled = True
                End If

                btnSeachDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = True
                btnApplyToShop.Disabled = True

                txtTemplateCode.ReadOnly = False
                txtTemplateName.ReadOnly = False
                txtNote.ReadOnly = False

                btnSearchVendor.Style.Add("display", "none")
                btnBackToDocument.Style.Add("display", "none")
                ddlVendorGroup.Enabled = False
                ddlVendor.Enabled = False
                RdoFromDate_DdlDay.Enabled = False
                RdoFromDate_DdlMonth.Enabled = False
                RdoFromDate_DdlYear.Enabled = False
                RdoToDate_DdlDay.Enabled = False
                RdoToDate_DdlMonth.Enabled = False
                RdoToDate_DdlYear.Enabled = False

                ddlvendorvattype.Enabled = False

            ' Status 1 is the only editable state: Save and Apply to Shop are on, Approve and
            ' Cancel follow the staff permissions, and the back button is shown. Field read-only
            ' flags are left as they are.
            Case 1                ' Document wait Approve
                btnCreateDocument.Style.Add("display", "none")
                btnSeachDocument.Disabled = False
                btnBackToDocument.Style.Add("display", "")
                btnSave.Disabled = False
                If objInv.StaffCanApproveDocument Then
                    btnAppove.Disabled = False
                Else
                    btnAppove.Disabled = True
                End If
                If objInv.StaffCanCancelDocument Then
                    btnCancelDocment.Disabled = False
                Else
                    btnCancelDocment.Disabled = True
                End If
                btnPrint.Disabled = True
                btnApplyToShop.Disabled = False
            ' Statuses 2, 3, 4 and 99 allow printing and starting a new template, but not saving,
            ' approving or cancelling.
            Case 2, 3, 4, 99
                btnCreateDocument.Disabled = False
                btnSeachDocument.Disabled = False
                btnBackToDocument.Disabled = False
                btnSave.Disabled = True
                btnAppove.Disabled = True
                btnCancelDocment.Disabled = True
                btnPrint.Disabled = False
                btnApplyToShop.Disabled = True

                txtTemplateCode.ReadOnly = False
                txtTemplateName.ReadOnly = False
                txtNote.ReadOnly = False
        End Select
    End Sub

    ''' <summary>
    ''' Fills ddlUnit with the units GetMaterialUnitNameForAddUpdateDocDetail returns for the
    ''' material and selects one. A non-negative selUnitID picks that unit; -1 picks the unit
    ''' flagged IsDefault. If several items match, the last one wins. The chosen id and the detail
    ''' id go into hidden fields that the save and unit-change handlers read.
    ''' </summary>
    Sub UnitName(ByVal docData As DocumentTemplate_Data, ByVal actionby As FocusControl, ByVal editDocDetailID As Integer, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer)
        Dim materialUnitResult As New List(Of MaterialUnitForDocDetail_Data)
        Dim defaultUnitID As Integer = 0
        Dim defaultPrivce As Decimal = 0
        Dim ddl As ListItem
        Dim i As Integer
        ddlUnit.Items.Clear()

        materialUnitResult = objInv.GetMaterialUnitNameForAddUpdateDocDetail(docData, editDocDetailID, materialID, False, ShopID)

        ' Example: units (5, default, 12.50) and (6, 150). selUnitID -1 selects 5 and writes
        ' 12.50; selUnitID 6 selects 6 and writes 150. selUnitID 7 selects nothing, leaves the
        ' price box unchanged and stores 0 in hdfMaterialUnitID.
        If materialUnitResult.Count > 0 Then
            For i = 0 To materialUnitResult.Count - 1
                ddl = New ListItem()
                ddl.Text = materialUnitResult(i).UnitLargeName
                ddl.Value = materialUnitResult(i).UnitLargeID
                ddlUnit.Items.Add(ddl)
                If selUnitID > -1 Then
                    If materialUnitResult(i).UnitLargeID = selUnitID Then
                        defaultUnitID = materialUnitResult(i).UnitLargeID
                        defaultPrivce = materialUnitResult(i).DefaultPrice
                    End If
                Else
                    If materialUnitResult(i).IsDefault Then
                        defaultUnitID = materialUnitResult(i).UnitLargeID
                        defaultPrivce = materialUnitResult(i).DefaultPrice
                    End If
                End If
            Next
        Else
            ' With no units the list gets a single "--" item valued -1, so SelectedValue stays
            ' readable.
            ddlUnit.Items.Insert(0, "--")
            ddlUnit.Items(0).Value = -1
        End If

        If defaultUnitID > 0 Then
            ddlUnit.SelectedValue = defaultUnitID
            txtPricePerUnit.Text = defaultPrivce.ToString(formatObject.CurrencyFormat, InvC)
        End If

        Select Case actionby
            Case FocusControl.Unit
                If defaultPrivce > 0 Then
                    txtPricePerUnit.Text = defaultPrivce.ToString(formatObject.CurrencyFormat, InvC)
                End If
        End Select

        ' hdfDocDetailID stays -1 when a material is being added rather than edited.
        hdfMaterialID.Value = materialID
        hdfMaterialUnitID.Value = defaultUnitID
        hdfDocDetailID.Value = editDocDetailID
    End Sub

    ''' <summary>
    ''' Handles a typed material code. It reloads the template first so docData is current, then
    ''' fills the entry row from the code lookup, without rebuilding the detail table.
    ''' </summary>
    Sub InitailMaterialInControl(ByVal actionBy As FocusControl)
        Dim msgText As String = ""
        Dim materialResult As List(Of ListMaterialDetail_Data)

        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), msgText) Then
            Call DisableButton(docData)

            ' txtCode_TextChanged passes FocusControl.Code, so from that caller the ModeEdit
            ' render branch is not taken.
            If Not Request.QueryString("ModeEdit") Is Nothing And actionBy = FocusControl.Initail Then
                Call ShowReport(docData, FocusControl.Initail)
            Else
                materialResult = SearchMaterialByCodeAndName(docData, txtCode.Text, msgText)

                If materialResult.Count > 0 Then
                    Me.btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = HttpUtility.HtmlEncode(materialResult(0).MaterialName)
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    txtAmount.Text = materialResult(0).AddAmount.ToString(formatObject.MaterialQtyFormat, InvC)

                    ' The material's AddUnitLargeID is preferred; otherwise the unit currently
                    ' selected in ddlUnit is kept. A conversion failure is caught and leaves -1,
                    ' which makes UnitName fall back to the default unit.
                    Dim useUnitID As Integer = -1
                    Try
                        If (materialResult(0).AddUnitLargeID > 0) Then
                            useUnitID = materialResult(0).AddUnitLargeID
                        Else
                            useUnitID = ddlUnit.SelectedValue
                        End If
                    Catch ex As Exception

                    End Try


                    Call UnitName(docData, FocusControl.Code, -1, materialResult(0).MaterialID, useUnitID, Request.QueryString("DocumentShopID"))
                Else
                    ' An unknown code disables Save, shows "No Data" in red and resets the unit
                    ' list to "--".
                    Me.btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.CurrencyFormat, InvC)
                    txtCode.Focus()
                    Call UnitName(docData, FocusControl.Code, -1, 0, -1, Request.QueryString("DocumentShopID"))
                End If
            End If
        Else
            msgResponse.Text = msgText
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the entry row for a given code (from txtCode or from the argument when updateRows
    ''' is True) while keeping the typed amount and the selected unit. txtAmount must hold a number,
    ''' because it is converted before any check.
    ''' </summary>
    Sub SetMaterialInControl(ByVal focusControls As FocusControl, ByVal materialCode As String, ByVal updateRows As Boolean)
        Dim msgText As String = ""
        Dim materialCodeText As String = ""
        Dim materialAmount As Decimal = 0
        Dim materialResult As List(Of ListMaterialDetail_Data)

        If Not updateRows Then
            materialCodeText = txtCode.Text
        Else
            materialCodeText = materialCode
        End If


        materialAmount = txtAmount.Text
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), msgText) Then
            Call DisableButton(docData)
            If Not Request.QueryString("ModeEdit") Is Nothing Then
                ' In ModeEdit the full report is re-rendered, passing the triggering control so
                ' focus and price handling follow it.
                Call ShowReport(docData, focusControls)
            Else
                materialResult = SearchMaterialByCodeAndName(docData, materialCodeText, msgText)
                If materialResult.Count > 0 Then
                    Me.btnSaveMaterial.Disabled = False
                    lbMaterialName.Text = HttpUtility.HtmlEncode(materialResult(0).MaterialName)
                    lbMaterialName.ForeColor = Drawing.Color.Black
                    txtAmount.Text = materialAmount.ToString(formatObject.MaterialQtyFormat, InvC)
                    ' Passing the current unit selection keeps the user's unit and refreshes its
                    ' default price.
                    Call UnitName(docData, focusControls, -1, materialResult(0).MaterialID, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))
                    If IsNumeric(txtAmount.Text) Then materialAmount = txtAmount.Text
                Else
                    Me.btnSaveMaterial.Disabled = True
                    lbMaterialName.Text = "No Data"
                    lbMaterialName.ForeColor = Drawing.Color.Red
                    txtAmount.Text = Zero.ToString(formatObject.MaterialQtyFormat, InvC)
                    Call UnitName(docData, focusControls, -1, 0, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))
                End If

                Select Case focusControls
                    Case FocusControl.Amount
                        ddlUnit.Focus()
                    Case FocusControl.Unit
                        btnSaveMaterial.Focus()
                End Select
            End If
        Else
            msgResponse.Text = msgText
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)
        End If
    End Sub

    ''' <summary>
    ''' Adds a material row without price fields (the transfer-request form of the module call). The
    ''' template is reloaded first so the module changes fresh state. It returns False when either
    ''' the load or the add fails, with resultText set by the failing step.
    ''' </summary>
    Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Qty As Decimal, ByVal UnitId As Integer, ByVal materialOrdering As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
            If Not objInv.Template_AddDocDetailForTransferRequest(docData, materialId, Qty, UnitId, materialOrdering, resultText) Then
                Return False
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Price form of the add. The caller passes the discount as either an amount or a percent,
    ''' depending on ddlDiscount, and the other as 0.
    ''' </summary>
    Function AddMaterialInDocDetial(ByVal materialId As Integer, ByVal Qty As Decimal, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal UnitId As Integer, ByVal materialOrdering As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
            If Not objInv.Template_AddDocDetailForRODocument(docData, materialId, Qty, UnitId, pricePerUnit, discountAmount, discountPercent, vatType, materialOrdering, resultText) Then
                Return False
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Updates the row at list position indexList, taken from hdfIndexList. That position refers to
    ''' the order Template_LoadTemplateDetail returned when the edit view was rendered.
    ''' </summary>
    Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Qty As Decimal, ByVal UnitId As Integer, ByVal materialOrdering As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
            If Not objInv.Template_UpdateDocDetailForTransferRequest(docData, indexList, materialId, Qty, UnitId, materialOrdering, resultText) Then
                Return False
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Price form of the update, with the same reload-then-change sequence and the same indexList
    ''' meaning.
    ''' </summary>
    Function UpdateMaterialInDocDetial(ByVal indexList As Integer, ByVal materialId As Integer, ByVal Qty As Decimal, ByVal pricePerUnit As Decimal, ByVal discountAmount As Decimal, ByVal discountPercent As Decimal, ByVal vatType As Integer, ByVal UnitId As Integer, ByVal materialOrdering As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
            If Not objInv.Template_UpdateDocDetailForRODocument(docData, indexList, materialId, Qty, UnitId, pricePerUnit, discountAmount, discountPercent, vatType, materialOrdering, resultText) Then
                Return False
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Deletes the rows whose DocDetailIDs are given; the ids come from the checked boxes on the
    ''' page.
    ''' </summary>
    Function DeleteMaterialInDocDetail(ByVal docDetailId() As Integer, ByRef resultText As String) As Boolean
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), resultText) Then
            If objInv.Template_DeleteTemplateDocDetail(docDetailId, docData, resultText) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Document type 12, taken from the query field rather than the dropdown, uses the prefinish
    ''' material lookup; every other type uses the normal lookup. The returned list is empty when
    ''' nothing matches.
    ''' </summary>
    Function SearchMaterialByCodeAndName(ByVal docData As DocumentTemplate_Data, ByVal searchCode As String, ByRef resultText As String) As List(Of ListMaterialDetail_Data)
        Dim listMaterial As New List(Of ListMaterialDetail_Data)
        If DocumentTypeID = 12 Then
            objInv.Material_GetPrefinishMaterialByCode(searchCode, docData, listMaterial, resultText)
        Else
            objInv.Material_GetMaterialByCode(searchCode, docData, listMaterial, resultText)
        End If
        Return listMaterial
    End Function

    ''' <summary>
    ''' Returns "First  Last" with two spaces between the names, or an empty string when the lookup
    ''' fails. It always reads through the local connection.
    ''' </summary>
    Function StaffInfo(ByVal staffId As Integer) As String
        Dim errMsg As String = ""
        Dim staff As New Staff_Data
        Dim result As String = ""

        If ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, staffId, staff, errMsg) Then
            result = staff.StaffFirstName & "  " & staff.StaffLastName
        Else
            result = ""
        End If

        Return result
    End Function

#Region "Method for Document"
    ''' <summary>
    ''' Adds the vendor groups without clearing the list first; Page_Load calls it only on the first
    ''' load. The "-- Select --" item with value "0" is inserted last at index 0, so it is the
    ''' default selection.
    ''' </summary>
    Sub ShowVendorGroup()
        Dim ddl As ListItem
        Dim listVendorGroup As New List(Of ListVendorGroup_Data)
        Dim msgText As String = ""
        Dim i As Integer

        If objInv.Vendor_ListVendorGroup(listVendorGroup, msgText) Then
            If listVendorGroup.Count > 0 Then
                For i = 0 To listVendorGroup.Count - 1
                    ddl = New ListItem()
                    ddl.Text = listVendorGroup(i).VendorGroupName
                    ddl.Value = listVendorGroup(i).VendorGroupID
                    ddlVendorGroup.Items.Add(ddl)
                Next
            End If
        End If

        ddlVendorGroup.Items.Insert(0, "-- Select --")
        ddlVendorGroup.Items(0).Value = "0"
    End Sub

    ''' <summary>
    ''' Rebuilds the vendor list for one group. The vendorShop argument is always replaced: with the
    ''' group's shopid column when the group row exists, otherwise with 1. The list then starts with
    ''' "-- Select --" valued "0".
    ''' </summary>
    Sub ShowVendor(ByVal vendorGroupID As Integer, ByVal vendorShop As Integer)
        Dim ddl As ListItem
        Dim listVendor As New List(Of ListVendorDetail_Data)
        Dim msgText As String = ""
        Dim i As Integer
        ddlVendor.Items.Clear()

        Dim dt As New DataTable
        ' The group row is read through the local connection, even when objInv works on the remote
        ' database.
        dt = objDB.List("select * from vendorgroup where vendorgroupid=" & vendorGroupID, objCnn)

        If dt.Rows.Count > 0 Then

            vendorShop = dt.Rows(0)("shopid")

        Else

            vendorShop = 1

        End If

        If objInv.Vendor_ListVendor(vendorGroupID, vendorShop, listVendor, msgText) Then
            If listVendor.Count > 0 Then
                For i = 0 To listVendor.Count - 1
                    ddl = New ListItem()
                    ddl.Text = listVendor(i).VendorName
                    ddl.Value = listVendor(i).VendorID
                    ddlVendor.Items.Add(ddl)
                Next
            End If
        End If

        ddlVendor.Items.Insert(0, "-- Select --")
        ddlVendor.Items(0).Value = "0"
    End Sub

    ''' <summary>
    ''' Rebuilds the document-type list from the template settings. The Count check is always true
    ''' right after Clear, so the fill always runs. A "Select:" item valued 0 is then put at the
    ''' top.
    ''' </summary>
    Sub DocumentTypeInfo(ByVal LangID As Integer)
        ListDocData = ClsWebInventory.Documents.GetDocumentTemplateSetting(objDB, objCnn, LangID)
        ddlDocumentType.Items.Clear()

        If (ddlDocumentType.Items.Count = 0) Then
            For i As Integer = 0 To ListDocData.Count - 1
                ddlDocumentType.Items.Insert(i, ListDocData.Item(i).DocumentTypeName)
                ddlDocumentType.Items(i).Value = ListDocData.Item(i).DocumentTypeID
            Next
        End If

        ddlDocumentType.Items.Insert(0, "Select:")
        ddlDocumentType.Items(0).Value = 0
        txtTemplateCode.MaxLength = 50

        ' In Action 2 the type from the query is preselected, so that value must be one of the
        ' listed types.
        If Request.QueryString("Action") = 2 Then
            ddlDocumentType.SelectedValue = Request.QueryString("DocumentTypeID")
        End If
    End Sub

    ''' <summary>
    ''' Creates a template of the query's document type. The new ids are written to the hidden
    ''' fields so later postbacks and redirects address the same template. Without the remote
    ''' connection, msgCheckHQ is returned as the failure text.
    ''' </summary>
    Function CreateNewDocument(ByRef resultText As String) As Boolean
        If checkConHQ Then
            If objInv.Template_NewTemplateDocument(DocumentTypeID, docData, resultText) Then
                hdfDocumentID.Value = docData.TemplateID
                hdfDocumentShopID.Value = docData.TemplateShopID
                Return True
            Else
                Return False
            End If
        Else
            resultText = msgCheckHQ
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same as the first overload, but it also hands the new TemplateID and TemplateShopID back to
    ''' the caller.
    ''' </summary>
    Function CreateNewDocument(ByRef resultText As String, ByRef templateID As Integer, ByRef templateShopID As Integer) As Boolean
        If checkConHQ Then
            If objInv.Template_NewTemplateDocument(DocumentTypeID, docData, resultText) Then
                hdfDocumentID.Value = docData.TemplateID
                hdfDocumentShopID.Value = docData.TemplateShopID
                templateID = docData.TemplateID
                templateShopID = docData.TemplateShopID
                Return True
            Else
                Return False
            End If
        Else
            resultText = msgCheckHQ
            Return False
        End If

    End Function

    ''' <summary>
    ''' Overload taking the type explicitly; btnCreateDocument_ServerClick uses it with the dropdown
    ''' value rather than the query value.
    ''' </summary>
    Function CreateNewDocument(ByRef resultText As String, ByVal templateTypeID As Integer, ByRef templateID As Integer, ByRef templateShopID As Integer) As Boolean
        If checkConHQ Then
            If objInv.Template_NewTemplateDocument(templateTypeID, docData, resultText) Then
                hdfDocumentID.Value = docData.TemplateID
                hdfDocumentShopID.Value = docData.TemplateShopID
                templateID = docData.TemplateID
                templateShopID = docData.TemplateShopID
                Return True
            Else
                Return False
            End If
        Else
            resultText = msgCheckHQ
            Return False
        End If

    End Function

    ''' <summary>
    ''' Saves only code, name and note; the hidden fields are refreshed from docData after the save.
    ''' </summary>
    Function SaveDocument(ByVal templateCode As String, ByVal templateName As String, ByVal templateNote As String, ByRef resultText As String) As Boolean
        If checkConHQ Then
            If objInv.Template_SaveTemplateDataIntoDB(docData, templateCode, templateName, templateNote, resultText) Then
                hdfDocumentID.Value = docData.TemplateID
                hdfDocumentShopID.Value = docData.TemplateShopID
                Return True
            Else
                Return False
            End If
        Else
            resultText = msgCheckHQ
            Return False
        End If

    End Function

    ''' <summary>
    ''' Saves vendor, default tax type and the date range as well. An unchosen date arrives as
    ''' DateTime.MinValue, because callers leave it as Nothing.
    ''' </summary>
    Function SaveDocument(ByVal templateCode As String, ByVal templateName As String, ByVal templateNote As String, ByVal vendorId As Integer, ByVal defaultTaxType As Integer, ByVal fromDate As DateTime, ByVal toDate As DateTime, ByRef resultText As String) As Boolean
        If checkConHQ Then
            If objInv.Template_SaveTemplateDataIntoDB(docData, templateCode, templateName, templateNote, vendorId, defaultTaxType, fromDate, toDate, resultText) Then
                hdfDocumentID.Value = docData.TemplateID
                hdfDocumentShopID.Value = docData.TemplateShopID
                Return True
            Else
                Return False
            End If
        Else
            resultText = msgCheckHQ
            Return False
        End If

    End Function

    ''' <summary>
    ''' Cancels the loaded template through the module and refreshes the hidden ids; it needs the
    ''' remote connection like the other document methods.
    ''' </summary>
    Function CancelDocment(ByRef docData As DocumentTemplate_Data, ByRef resultText As String) As Boolean
        If checkConHQ Then
            If objInv.Template_CancelTemplate(docData, resultText) Then
                hdfDocumentID.Value = docData.TemplateID
                hdfDocumentShopID.Value = docData.TemplateShopID
                Return True
            Else
                Return False
            End If
        Else
            resultText = msgCheckHQ
            Return False
        End If

    End Function

    ''' <summary>
    ''' Loads a template and its detail rows into docData. The module receives the ids in the order
    ''' DocID, ShopID, oldDocID, oldShopID. Query values passed in as missing arrive as 0. The
    ''' hidden fields are updated from docData even when the load fails.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        If checkConHQ Then
            If objInv.Template_LoadTemplateDetail(DocID, ShopID, oldDocID, oldShopID, docData, resultText) Then
                hdfDocumentID.Value = docData.TemplateID
                hdfDocumentShopID.Value = docData.TemplateShopID
                Return True
            Else
                hdfDocumentID.Value = docData.TemplateID
                hdfDocumentShopID.Value = docData.TemplateShopID
                Return False
            End If
        Else
            resultText = msgCheckHQ
            Return False
        End If

    End Function

    ''' <summary>
    ''' Closes both connections at the end of every request. Closing an ADO.NET connection that was
    ''' never opened does nothing.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        objCnn.Close()
        objCnnHQ.Close()
    End Sub
#End Region

#Region "Method for Check Document Valid"
    ''' <summary>
    ''' Validates the header before Create and Save. The dates are built only to check that they
    ''' exist: 31 February throws, and the catch shows an alert. The values are discarded and
    ''' callers build them again. Sentinel -1 in any of the three lists means no date, with no
    ''' alert.
    ''' </summary>
    Private Function CheckValidSaveDocumentTemplate() As Boolean
        Try
            Dim FromDate As DateTime = Nothing
            Dim ToDate As DateTime = Nothing

            If RdoFromDate_DdlYear.SelectedValue <> -1 And RdoFromDate_DdlMonth.SelectedValue <> -1 And RdoFromDate_DdlDay.SelectedValue <> -1 Then
                FromDate = New DateTime(CInt(RdoFromDate_DdlYear.SelectedValue), CInt(RdoFromDate_DdlMonth.SelectedValue), CInt(RdoFromDate_DdlDay.SelectedValue))
            End If

            If RdoToDate_DdlYear.SelectedValue <> -1 And RdoToDate_DdlMonth.SelectedValue <> -1 And RdoToDate_DdlDay.SelectedValue <> -1 Then
                ToDate = New DateTime(CInt(RdoToDate_DdlYear.SelectedValue), CInt(RdoToDate_DdlMonth.SelectedValue), CInt(RdoToDate_DdlDay.SelectedValue))
            End If
        Catch ex As Exception
            Dim errorMsg As String = InventoryUtil.GetLangText(ListLangData, 4, "!! ตรวจสอบการเลือกวันที่เริ่มต้นและวันที่สิ้นสุดใหม่อีกครั้ง")
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" + errorMsg + "');", True)
            Return False
        End Try

        Dim cDocSetting As DocumentTemplateSetting_Data
        ' The length rule uses the dropdown's document type. With MaxLenTemplatecode 6, "AB12"
        ' alerts as too short and "AB12345" as too long, while 0 disables the check.
        cDocSetting = ClsWebInventory.Documents.GetDocumentTemplateSettingForDocumentType(objDB, objCnn, CInt(ddlDocumentType.SelectedValue), langID)

        If cDocSetting.MaxLenTemplatecode > 0 Then
            If Len(txtTemplateCode.Text) > cDocSetting.MaxLenTemplatecode Then
                Dim errorMsg As String = InventoryUtil.GetLangText(ListLangData, 5, "!! รหัสเทมเพลทเกินค่าที่กำหนด กรุณากำหนดรหัสเทมเพลทใหม่")
                ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" + errorMsg + "');", True)
                txtTemplateCode.Focus()
                Return False
            Else
                If Len(txtTemplateCode.Text) < cDocSetting.MaxLenTemplatecode Then
                    Dim errorMsg As String = InventoryUtil.GetLangText(ListLangData, 6, "!! รหัสเทมเพลทต้องมีจำนวน") & " " & cDocSetting.MaxLenTemplatecode & " " & InventoryUtil.GetLangText(ListLangData, 7, "หลัก กรุณากำหนดรหัสเทมเพลทใหม่")
                    ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" + errorMsg + "');", True)
                    txtTemplateCode.Focus()
                    Return False
                End If
            End If
        End If

        Return True
    End Function
#End Region

    ''' <summary>
    ''' Validates, builds the optional dates, creates a template of the dropdown type, reloads it
    ''' and saves the header. On success the browser is redirected to Action 2 for the new template;
    ''' on failure the message is shown and the template is re-rendered.
    ''' </summary>
    Protected Sub btnCreateDocument_ServerClick(sender As Object, e As EventArgs) Handles btnCreateDocument.ServerClick
        Dim msgText As String = ""
        Dim newDocID As Integer = 0
        Dim newDocShopID As Integer = 0
        Dim FromDate As DateTime = Nothing
        Dim ToDate As DateTime = Nothing

        If Not CheckValidSaveDocumentTemplate() Then
            Exit Sub
        End If

        ' Sentinel -1 in any of the three parts leaves the date as Nothing, which is
        ' DateTime.MinValue.
        If RdoFromDate_DdlYear.SelectedValue <> -1 And RdoFromDate_DdlMonth.SelectedValue <> -1 And RdoFromDate_DdlDay.SelectedValue <> -1 Then
            FromDate = New DateTime(CInt(RdoFromDate_DdlYear.SelectedValue), CInt(RdoFromDate_DdlMonth.SelectedValue), CInt(RdoFromDate_DdlDay.SelectedValue))
        End If

        If RdoToDate_DdlYear.SelectedValue <> -1 And RdoToDate_DdlMonth.SelectedValue <> -1 And RdoToDate_DdlDay.SelectedValue <> -1 Then
            ToDate = New DateTime(CInt(RdoToDate_DdlYear.SelectedValue), CInt(RdoToDate_DdlMonth.SelectedValue), CInt(RdoToDate_DdlDay.SelectedValue))
        End If

        If CreateNewDocument(msgText, CInt(ddlDocumentType.SelectedValue), newDocID, newDocShopID) Then
            Try
                If LoadNewDocument(newDocShopID, newDocID, 0, 0, msgText) Then
                    ' Types 1 and 39 save vendor, tax type and dates; other types save only code,
                    ' name and note. Single quotes and equals signs are stripped from all three
                    ' texts first.
                    If ddlDocumentType.SelectedValue = 1 Or ddlDocumentType.SelectedValue = 39 Then
                        If Not SaveDocument(txtTemplateCode.Text.Replace("'", "").Replace("=", ""), txtTemplateName.Text.Replace("'", "").Replace("=", ""), txtNote.Text.Replace("'", "").Replace("=", ""), ddlVendor.SelectedValue, ddlvendorvattype.SelectedValue, FromDate, ToDate, msgText) Then
                            msgResponse.Text = msgText
                            Call DisableButton(docData)
                            Call ShowReport(docData, FocusControl.Initail)
                        Else
                            Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        End If
                    Else
                        If Not SaveDocument(txtTemplateCode.Text.Replace("'", "").Replace("=", ""), txtTemplateName.Text.Replace("'", "").Replace("=", ""), txtNote.Text.Replace("'", "").Replace("=", ""), msgText) Then
                            msgResponse.Text = msgText
                            Call DisableButton(docData)
                            Call ShowReport(docData, FocusControl.Initail)
                        Else
                            Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        Else
            msgResponse.Text = msgText
            Call DisableButton(docData)
            Call ShowReport(docData, FocusControl.Initail)
        End If
    End Sub

    ''' <summary>
    ''' Saves the header of an existing template. With no Action or Action 1 the ids come from the
    ''' hidden fields; otherwise they come from the query, and a missing query id stays 0.
    ''' </summary>
    Protected Sub btnSave_ServerClick(sender As Object, e As EventArgs) Handles btnSave.ServerClick
        Dim msgText As String = ""
        Dim templateID As Integer = 0
        Dim templateShopID As Integer = 0

        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            templateID = hdfDocumentID.Value
            templateShopID = hdfDocumentShopID.Value
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                templateID = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                templateShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        Dim FromDate As DateTime = Nothing
        Dim ToDate As DateTime = Nothing

        If Not CheckValidSaveDocumentTemplate() Then
            Exit Sub
        End If

        If RdoFromDate_DdlYear.SelectedValue <> -1 And RdoFromDate_DdlMonth.SelectedValue <> -1 And RdoFromDate_DdlDay.SelectedValue <> -1 Then
            FromDate = New DateTime(CInt(RdoFromDate_DdlYear.SelectedValue), CInt(RdoFromDate_DdlMonth.SelectedValue), CInt(RdoFromDate_DdlDay.SelectedValue))
        End If

        If RdoToDate_DdlYear.SelectedValue <> -1 And RdoToDate_DdlMonth.SelectedValue <> -1 And RdoToDate_DdlDay.SelectedValue <> -1 Then
            ToDate = New DateTime(CInt(RdoToDate_DdlYear.SelectedValue), CInt(RdoToDate_DdlMonth.SelectedValue), CInt(RdoToDate_DdlDay.SelectedValue))
        End If

        If LoadNewDocument(templateShopID, templateID, 0, 0, msgText) Then
            ' Both branches call the vendor-and-date overload, so every document type saves
            ' vendor, tax type and dates here.
            If ddlDocumentType.SelectedValue = 1 Or ddlDocumentType.SelectedValue = 39 Then
                If Not SaveDocument(txtTemplateCode.Text.Replace("'", "").Replace("=", ""), txtTemplateName.Text.Replace("'", "").Replace("=", ""), txtNote.Text.Replace("'", "").Replace("=", ""), ddlVendor.SelectedValue, ddlvendorvattype.SelectedValue, FromDate, ToDate, msgText) Then
                    msgResponse.Text = msgText
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                Else
                    Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                End If
            Else
                If Not SaveDocument(txtTemplateCode.Text.Replace("'", "").Replace("=", ""), txtTemplateName.Text.Replace("'", "").Replace("=", ""), txtNote.Text.Replace("'", "").Replace("=", ""), ddlVendor.SelectedValue, ddlvendorvattype.SelectedValue, FromDate, ToDate, msgText) Then
                    msgResponse.Text = msgText
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                Else
                    Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancels the current template after reloading it. The ids are resolved the same way as in
    ''' btnSave_ServerClick, and success redirects back to the Action 2 view.
    ''' </summary>
    Protected Sub btnCancelDocment_ServerClick(sender As Object, e As EventArgs) Handles btnCancelDocment.ServerClick
        If checkConHQ Then
            Dim msgText As String = ""
            Dim templateID As Integer = 0
            Dim templateShopID As Integer = 0

            If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
                templateID = hdfDocumentID.Value
                templateShopID = hdfDocumentShopID.Value
            Else
                If Not Request.QueryString("DocumentID") Is Nothing Then
                    templateID = CInt(Request.QueryString("DocumentID"))
                End If
                If Not Request.QueryString("DocumentShopID") Is Nothing Then
                    templateShopID = CInt(Request.QueryString("DocumentShopID"))
                End If
            End If

            If LoadNewDocument(templateShopID, templateID, 0, 0, msgText) Then
                If Not CancelDocment(docData, msgText) Then
                    msgResponse.Text = msgText
                    Call DisableButton(docData)
                    Call ShowReport(docData, FocusControl.Initail)
                Else
                    Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the template search in a new window through a startup script carrying the current ids
    ''' and pms_url.
    ''' </summary>
    Protected Sub btnSeachDocument_ServerClick(sender As Object, e As EventArgs) Handles btnSeachDocument.ServerClick
        If checkConHQ Then
            Dim jsString As String = ""
            jsString = "window.open('SearchDocumentTemplate.aspx?Action=2&RequestFormID=DocumentTemplate&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&documentTypeid=0" & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=980,height=600')"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", jsString, True)
        End If
    End Sub

    ''' <summary>
    ''' A typed code refreshes the entry row only when the remote connection is usable.
    ''' </summary>
    Protected Sub txtCode_TextChanged(sender As Object, e As EventArgs) Handles txtCode.TextChanged
        If checkConHQ Then
            Call InitailMaterialInControl(FocusControl.Code)
        End If
    End Sub

    ''' <summary>
    ''' Opens the vendor search pop-up, passing the current Action (1 when absent) so the pop-up can
    ''' return to the same view.
    ''' </summary>
    Protected Sub btnSearchVendor_Click(sender As Object, e As EventArgs) Handles btnSearchVendor.Click
        Dim jsString As String = ""
        Dim action As Integer
        If Not Request.QueryString("Action") Is Nothing Then
            action = CInt(Request.QueryString("Action"))
        Else
            action = 1
        End If
        jsString = "window.open('SearchVendors.aspx?Action=" & action & "&RequestFormID=DocumentTemplate&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url & "', '', 'width=800,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", jsString, True)
    End Sub

    ''' <summary>
    ''' Adds or updates one material row and then renumbers the rows' ordering. The layout setting
    ''' is read again for the dropdown's document type. The price layout sends price, discount and
    ''' VAT; the other layout sends quantity and unit only. Success redirects to the Action 2 view;
    ''' an exception's message is shown instead.
    ''' </summary>
    Protected Sub btnSaveMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnSaveMaterial.ServerClick
        Dim docUsePrice As Integer = 0
        docUsePrice = ClsWebInventory.Documents.IsDocumentTemplateUsePriceColumn(objDB, objCnn, langID, ddlDocumentType.SelectedValue)
        Try
            If checkConHQ Then
                Select Case docUsePrice
                    Case 1
                        Dim msgText As String = ""
                        Dim materialAmount As Decimal = 0
                        Dim materialPricePerUnit As Decimal = 0
                        Dim materialDiscount As Decimal = 0
                        Dim discountPercent As Decimal = 0
                        Dim materialOrdering As Integer = 1
                        Dim orderNum() As String
                        Dim flag As String

                        ' Decodes the ddlorder value. Flag 1 (top) gives 0, flag 2 gives the
                        ' stored ordering of the row the item follows, and flag 3 (bottom) gives
                        ' the sort key minus 10. For example "30-2-20" gives 20, and "50-3" with
                        ' three rows gives 40.
                        orderNum = ddlorder.SelectedValue.Split("-")
                        flag = orderNum(1)

                        If flag = "1" Then
                            materialOrdering = 0
                        ElseIf flag = "2" Then
                            materialOrdering = CInt(orderNum(2))
                        ElseIf flag = "3" Then
                            materialOrdering = orderNum(0) - 10
                        End If

                        If IsNumeric(txtAmount.Text) Then materialAmount = txtAmount.Text
                        If IsNumeric(txtPricePerUnit.Text) Then materialPricePerUnit = txtPricePerUnit.Text
                        ' Discount mode 2 sends the text as a percent and 0 as the amount; any
                        ' other mode sends it as an amount and 0 as the percent.
                        If ddlDiscount.SelectedValue = 2 Then
                            If IsNumeric(txtDiscount.Text) Then discountPercent = txtDiscount.Text
                        Else
                            If IsNumeric(txtDiscount.Text) Then materialDiscount = txtDiscount.Text
                        End If

                        If Request.QueryString("Action") = 2 Then  ' 2:      ADD Material IN Document
                            If AddMaterialInDocDetial(hdfMaterialID.Value, materialAmount, materialPricePerUnit, materialDiscount, discountPercent, ddlVAT.SelectedValue, ddlUnit.SelectedValue, materialOrdering, msgText) Then
                                ' After the add succeeds, the positions are renumbered so the new
                                ' row sits at the chosen place.
                                UpdateOrderMaterial(CInt(hdfMaterialID.Value), materialOrdering)
                                Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                            Else
                                msgResponse.Text = msgText
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If
                        ElseIf Request.QueryString("Action") = 3 Then      ' 3:      Edit Material IN Document
                            ' hdfIndexList holds the list position captured by ShowReport when the
                            ' edit view was rendered.
                            If UpdateMaterialInDocDetial(hdfIndexList.Value, hdfMaterialID.Value, materialAmount, materialPricePerUnit, materialDiscount, discountPercent, ddlVAT.SelectedValue, ddlUnit.SelectedValue, materialOrdering, msgText) Then
                                UpdateOrderMaterial(CInt(hdfMaterialID.Value), materialOrdering)
                                Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                            Else
                                msgResponse.Text = msgText
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If
                        End If
                    Case Else
                        Dim msgText As String = ""
                        Dim materialAmount As Decimal = 0
                        Dim materialPricePerUnit As Decimal = 0
                        Dim materialDiscount As Decimal = 0
                        Dim discountPercent As Decimal = 0
                        Dim materialOrdering As Integer = 1
                        Dim orderNum() As String
                        Dim flag As String

                        orderNum = ddlorder.SelectedValue.Split("-")
                        flag = orderNum(1)

                        If flag = "1" Then
                            materialOrdering = 0
                        ElseIf flag = "2" Then
                            materialOrdering = CInt(orderNum(2))
                        ElseIf flag = "3" Then
                            materialOrdering = orderNum(0) - 10
                        End If

                        ' The quantity-only layout sends only amount, unit and position.
                        If IsNumeric(txtAmount.Text) Then materialAmount = txtAmount.Text

                        If Request.QueryString("Action") = 2 Then      ' 2:      ADD Material IN Document
                            If AddMaterialInDocDetial(hdfMaterialID.Value, materialAmount, ddlUnit.SelectedValue, materialOrdering, msgText) Then
                                UpdateOrderMaterial(CInt(hdfMaterialID.Value), materialOrdering)
                                Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                            Else
                                msgResponse.Text = msgText
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If
                        ElseIf Request.QueryString("Action") = 3 Then      ' 3:      Edit Material IN Document
                            If UpdateMaterialInDocDetial(hdfIndexList.Value, hdfMaterialID.Value, materialAmount, ddlUnit.SelectedValue, materialOrdering, msgText) Then
                                UpdateOrderMaterial(CInt(hdfMaterialID.Value), materialOrdering)
                                Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                            Else
                                msgResponse.Text = msgText
                                Call DisableButton(docData)
                                Call ShowReport(docData, FocusControl.Initail)
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception
            msgResponse.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Renumbers the template rows in steps of 10 after an add or update. Rows before the material
    ''' keep their ordering. The material gets the requested ordering, or previous+10 when that
    ''' value equals the preceding row's ordering, and each later row takes the next multiple. All
    ''' UPDATE statements go out as one batch, on the remote connection when it is open, otherwise
    ''' on the local one.
    ''' </summary>
    Sub UpdateOrderMaterial(ByVal materialID As Integer, ByVal ordering As Integer)
        Dim found As Boolean = False
        Dim result As New System.Text.StringBuilder()
        Dim i As Integer
        Dim currentOrder As Integer = 0
        Dim previousOrder As Integer = 0
        Dim msgText As String = ""
        If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("OldDocumentShopID"), Request.QueryString("OldDocumentID"), msgText) Then
            ' An empty template has nothing to renumber.
            If Not docData.TemplateDetailList.Count > 0 Then
                Exit Sub
            Else
                For i = 0 To docData.TemplateDetailList.Count - 1
                    If Not found Then
                        ' Matching is by MaterialID, so when a material appears twice, only its
                        ' first occurrence is placed. Example: orderings [10, 20, 30] with the
                        ' material first and a requested 0: previousOrder is 0, so it gets 10 and
                        ' the next rows get 20 and 30.
                        If materialID = docData.TemplateDetailList(i).MaterialID Then
                            found = True
                            If ordering = previousOrder Then
                                currentOrder = previousOrder + 10
                            Else
                                currentOrder = ordering
                            End If
                            result.Append("UPDATE documenttemplatedetail SET TemplateDetailOrdering=" & currentOrder & " WHERE TemplateID=" & docData.TemplateDetailList(i).DocumentID & " AND TemplateShopID=" & docData.TemplateDetailList(i).DocumentShopID & " AND templatedetailid=" & docData.TemplateDetailList(i).DocDetailID & ";")
                            currentOrder += 10
                        Else
                            previousOrder = docData.TemplateDetailList(i).DocDetailOrdering
                        End If
                    Else
                        result.Append("UPDATE documenttemplatedetail SET TemplateDetailOrdering=" & currentOrder & " WHERE TemplateID=" & docData.TemplateDetailList(i).DocumentID & " AND TemplateShopID=" & docData.TemplateDetailList(i).DocumentShopID & " AND templatedetailid=" & docData.TemplateDetailList(i).DocDetailID & ";")
                        currentOrder += 10
                    End If
                Next
                objDB.sqlExecute(result.ToString(), If(objCnnHQ.State = ConnectionState.Open, objCnnHQ, objCnn))
            End If
        End If


    End Sub

    ''' <summary>
    ''' Leaves edit mode by reloading the Action 2 view of the same template.
    ''' </summary>
    Protected Sub btnCancelMaterial_ServerClick(sender As Object, e As EventArgs) Handles btnCancelMaterial.ServerClick
        Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
    End Sub

    ''' <summary>
    ''' Deletes the checked rows. Request.Form("chk") returns the checked DocDetailIDs comma-joined,
    ''' for example "12,15". Nothing counts as equal to "" in VB string comparison, so when no box
    ''' is checked nothing happens.
    ''' </summary>
    Protected Sub btnDelete_ServerClick(sender As Object, e As EventArgs) Handles btnDelete.ServerClick
        If checkConHQ Then
            Dim chkBoxList As String = ""
            Dim docDetailList() As Integer
            Dim msgText As String = ""

            chkBoxList = Request.Form("chk")

            Dim q As Integer
            If chkBoxList <> "" Then

                ' A comma means several ids; each part is appended to the array, growing it by one
                ' each time. A single value becomes a one-element array.
                If chkBoxList.IndexOf(",") >= 0 Then
                    Dim chkBoxValues() As String
                    chkBoxValues = chkBoxList.Split(",")
                    ReDim docDetailList(-1)
                    For q = 0 To chkBoxValues.Length - 1
                        ReDim Preserve docDetailList(UBound(docDetailList) + 1)
                        docDetailList(UBound(docDetailList)) = CInt(chkBoxValues(q))
                    Next
                Else
                    ReDim docDetailList(-1)
                    ReDim Preserve docDetailList(UBound(docDetailList) + 1)
                    docDetailList(UBound(docDetailList)) = CInt(chkBoxList)
                End If

                If docDetailList.Count > 0 Then
                    ' Deletion runs only in Action 2 or 3; both reload the template before
                    ' deleting and redirect to Action 2 on success.
                    If Request.QueryString("Action") = 2 Then  ' 2:      ADD Material IN Document
                        If DeleteMaterialInDocDetail(docDetailList, msgText) Then
                            Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        Else
                            msgResponse.Text = msgText
                            Call DisableButton(docData)
                            Call ShowReport(docData, FocusControl.Initail)
                        End If
                    ElseIf Request.QueryString("Action") = 3 Then      ' 3:      Edit Material IN Document
                        If DeleteMaterialInDocDetail(docDetailList, msgText) Then
                            Response.Redirect("DocumentTemplate.aspx?Action=2&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & pms_url)
                        Else
                            msgResponse.Text = msgText
                            Call DisableButton(docData)
                            Call ShowReport(docData, FocusControl.Initail)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns to the empty-template view, because the redirect carries no Action.
    ''' </summary>
    Protected Sub btnBackToDocument_ServerClick(sender As Object, e As EventArgs) Handles btnBackToDocument.ServerClick
        Response.Redirect("DocumentTemplate.aspx?a=0" & pms_url)
    End Sub

    Protected Sub ddlVendorGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlVendorGroup.SelectedIndexChanged
        ' Changing the group rebuilds the vendor list, which resets the vendor selection to "--
        ' Select --".
        If checkConHQ Then Call Me.ShowVendor(ddlVendorGroup.SelectedValue, InvId)
    End Sub

    ''' <summary>
    ''' Copies the selected vendor's DefaultTaxType into both VAT dropdowns. The query must return a
    ''' row, and the tax value must exist in both lists. When the column is missing, only the vendor
    ''' tax dropdown is set to 0.
    ''' </summary>
    Sub GetDefaultVAT()
        Dim dt As New DataTable
        If ddlVendor.SelectedValue > 0 Then
            dt = objDB.List("SELECT * FROM vendors WHERE vendorid=" & CInt(ddlVendor.SelectedValue), objCnn)
            If dt.Columns.Contains("DefaultTaxType") Then

                ddlvendorvattype.SelectedValue = dt.Rows(0)("DefaultTaxType")
                ddlVAT.SelectedValue = dt.Rows(0)("DefaultTaxType")

            Else

                ddlvendorvattype.SelectedValue = 0

            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the apply-to-shop pop-up for the current template, passing the hidden ids and pms_url.
    ''' </summary>
    Protected Sub btnApplyToShop_ServerClick(sender As Object, e As EventArgs) Handles btnApplyToShop.ServerClick
        Dim jsString As String = ""
        jsString = "window.open('DocumentTemplateApplyToShop.aspx?Action=2&RequestFormID=DocumentTemplate&DocumentID=" & hdfDocumentID.Value & "&DocumentShopID=" & hdfDocumentShopID.Value & "&documentTypeid=0" & pms_url & "','_blank','location=1,status=1,scrollbars=1,width=580,height=600')"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", jsString, True)
    End Sub

    Protected Sub ddlVendor_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlVendor.SelectedIndexChanged
        GetDefaultVAT()
    End Sub

    ''' <summary>
    ''' A unit change reloads the template and reruns UnitName with the new unit and the stored
    ''' material and detail ids, so the price box shows that unit's default price.
    ''' </summary>
    Protected Sub ddlUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlUnit.SelectedIndexChanged
        Dim msgText As String = ""
        Dim templateID As Integer = 0
        Dim templateShopID As Integer = 0

        If Request.QueryString("Action") Is Nothing Or Request.QueryString("Action") = 1 Then
            templateID = hdfDocumentID.Value
            templateShopID = hdfDocumentShopID.Value
        Else
            If Not Request.QueryString("DocumentID") Is Nothing Then
                templateID = CInt(Request.QueryString("DocumentID"))
            End If
            If Not Request.QueryString("DocumentShopID") Is Nothing Then
                templateShopID = CInt(Request.QueryString("DocumentShopID"))
            End If
        End If

        If LoadNewDocument(templateShopID, templateID, 0, 0, msgText) Then
            Call UnitName(docData, FocusControl.Price, hdfDocDetailID.Value, hdfMaterialID.Value, ddlUnit.SelectedValue, Request.QueryString("DocumentShopID"))
        End If
    End Sub

    ''' <summary>
    ''' A positive setting limits the code box to that many characters; 0 or less restores the
    ''' 50-character default.
    ''' </summary>
    Private Sub SetMaxLenTemplateCode(ByVal maxLen As Integer)
        If maxLen > 0 Then
            txtTemplateCode.MaxLength = maxLen
        Else
            txtTemplateCode.MaxLength = 50 'NOTE: set default length
        End If
    End Sub

    ''' <summary>
    ''' Only the code length limit follows the type change. The "Select:" item (value 0) restores
    ''' the default, and the rest of the layout changes at the next ShowReport.
    ''' </summary>
    Protected Sub ddlDocumentType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlDocumentType.SelectedIndexChanged
        If ddlDocumentType.SelectedValue <= 0 Then
            Call SetMaxLenTemplateCode(0)
        Else
            Dim cDocSetting As DocumentTemplateSetting_Data
            cDocSetting = ClsWebInventory.Documents.GetDocumentTemplateSettingForDocumentType(objDB, objCnn, CInt(ddlDocumentType.SelectedValue), langID)
            Call SetMaxLenTemplateCode(cDocSetting.MaxLenTemplatecode)
        End If
    End Sub

#End Region

End Class
