Imports System.Data
Imports System.Net.Http
Imports MySql.Data.MySqlClient

' Drives the running site (started by `bash run.sh test`) as a browser does, and reads the database.
Public Class Site
    Public Const Base As String = "http://127.0.0.1:8088/"
    ''' <summary>
    ''' Tests change user, role, language and inventory by replacing these exact query pieces, so
    ''' their spelling and order must stay as written.
    ''' </summary>
    Public Const PageUrl As String = "Inventory/DocumentTemplate.aspx?LangID=1&StaffID=2&StaffRoleID=1&InvenID=1"
    Public Const DbConnection As String = "server=127.0.0.1;database=shopinventory;uid=shopweb;pwd=shopweb"

    ''' <summary>
    ''' Url is the address that was requested, kept so that a relative Location can be resolved
    ''' against it.
    ''' </summary>
    Public Class Reply
        Public Url As Uri, Status As Integer, Location As String, Body As String
    End Class

    Private ReadOnly client As HttpClient

    Public Sub New()
        ' Redirects are not followed, so tests can assert 302 and Location. The cookie container
        ' keeps the sign-in cookie for every later request of this instance.
        Dim handler As New HttpClientHandler() With {.AllowAutoRedirect = False, .UseCookies = True, .CookieContainer = New CookieContainer()}
        client = New HttpClient(handler) With {.Timeout = TimeSpan.FromSeconds(120)}
    End Sub

    ' One request, no redirect followed; form = Nothing makes a GET.
    Public Function Fetch(url As String, Optional form As Dictionary(Of String, String) = Nothing) As Reply
        ' Relative paths resolve against Base.
        Dim target As New Uri(New Uri(Base), url)
        Dim res As HttpResponseMessage
        If form Is Nothing Then
            ' .Result blocks until the response arrives, and the 120-second timeout bounds that
            ' wait.
            res = client.GetAsync(target).Result
        Else
            ' Keys and values are URL-encoded, and a Nothing value is sent as empty.
            Dim body = String.Join("&", form.Select(Function(p) Web.HttpUtility.UrlEncode(p.Key) & "=" & Web.HttpUtility.UrlEncode(If(p.Value, ""))))
            res = client.PostAsync(target, New StringContent(body, Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result
        End If
        ' OriginalString keeps the Location as the server sent it, often relative. Tests match it
        ' with Contains and EndsWith.
        Dim loc = If(res.Headers.Location Is Nothing, Nothing, res.Headers.Location.OriginalString)
        Return New Reply With {.Url = target, .Status = CInt(res.StatusCode), .Location = loc, .Body = res.Content.ReadAsStringAsync().Result}
    End Function

    ' Follows redirects (GET) until a page answers.
    Public Function Follow(r As Reply) As Reply
        For i = 1 To 10
            ' At most 10 hops are made. A 3xx without a Location, or one still redirecting after
            ' ten hops, comes back as is.
            If r.Status < 300 OrElse r.Status >= 400 OrElse r.Location Is Nothing Then Exit For
            r = Fetch(New Uri(r.Url, r.Location).AbsoluteUri)
        Next
        Return r
    End Function

    Public Function GetPage(url As String) As String
        Return Follow(Fetch(url)).Body
    End Function

    Public Function SignIn(name As String) As Reply
        ' The GET supplies the view state. Posting the button's name and value with an empty event
        ' target makes ASP.NET raise its click.
        Dim html = GetPage("stubs/Login.aspx")
        Return Post("stubs/Login.aspx", html, "", "txtUserName", name, "btnLogin", "Sign in")
    End Function

    ' Posts back the form of `html` (got from `url`) as a browser would, with `fields` (name, value, ...) changed.
    Public Function Post(url As String, html As String, eventTarget As String, ParamArray fields() As String) As Reply
        Dim form = FormValues(html)
        ' Names and values alternate; an odd trailing name is ignored.
        For i = 0 To fields.Length - 2 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        ' This is replaced on every post. A control that posts back on change names itself here,
        ' while an empty target leaves ASP.NET to find a button by the name posted in fields.
        form("__EVENTTARGET") = eventTarget
        If Not form.ContainsKey("__EVENTARGUMENT") Then form("__EVENTARGUMENT") = ""
        ' The action of the first form, which Login sets to its raw URL, decides where the post
        ' goes. Without an action, the post goes to the page URL.
        Dim action = Regex.Match(html, "<form\b[^>]*>", RegexOptions.IgnoreCase).Value
        Dim target = Attr(action, "action")
        Dim pageUri As New Uri(New Uri(Base), url)
        Return Fetch(If(String.IsNullOrEmpty(target), pageUri, New Uri(pageUri, target)).AbsoluteUri, form)
    End Function

    ' What a browser sends for the first form of `html`: hidden and text inputs, checked boxes, textareas, selected options.
    Public Shared Function FormValues(html As String) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        ' Only the first form counts; without a form tag, the whole document is scanned.
        Dim m = Regex.Match(html, "<form\b.*?</form>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim body = If(m.Success, m.Value, html)
        For Each t As Match In Regex.Matches(body, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attr(t.Value, "name"), type = If(Attr(t.Value, "type"), "text").ToLowerInvariant()
            ' Disabled and unnamed inputs are left out, as browsers leave them out. Only the types
            ' listed below are ever added, so submit inputs are never sent.
            If name Is Nothing OrElse Attr(t.Value, "disabled") IsNot Nothing Then Continue For
            Select Case type
                Case "hidden", "text", "password", "number" : form(name) = If(Attr(t.Value, "value"), "")
                ' An unchecked box sends nothing. A checked one without a value sends "on", as
                ' browsers do.
                Case "checkbox", "radio" : If Attr(t.Value, "checked") IsNot Nothing Then form(name) = If(Attr(t.Value, "value"), "on")
            End Select
        Next
        For Each t As Match In Regex.Matches(body, "(<textarea\b[^>]*>)(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(t.Groups(1).Value, "name")
            ' The first newline after the opening tag is dropped, as HTML parsing drops it.
            If name IsNot Nothing Then form(name) = Regex.Replace(WebUtility.HtmlDecode(t.Groups(2).Value), "^\r?\n", "")
        Next
        For Each t As Match In Regex.Matches(body, "(<select\b[^>]*>)(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(t.Groups(1).Value, "name")
            If name Is Nothing OrElse Attr(t.Groups(1).Value, "disabled") IsNot Nothing Then Continue For
            Dim opts = Regex.Matches(t.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase).Cast(Of Match)().Select(Function(o) o.Value).ToList()
            ' The last selected option wins, otherwise the first option is used. A select with no
            ' options is not sent.
            Dim chosen = opts.LastOrDefault(Function(o) Attr(o, "selected") IsNot Nothing)
            If chosen Is Nothing Then chosen = opts.FirstOrDefault()
            If chosen IsNot Nothing Then form(name) = If(Attr(chosen, "value"), "")
        Next
        Return form
    End Function

    ' The decoded value of attribute `name` in the tag, "" for a bare attribute, Nothing when absent.
    Public Shared Function Attr(tag As String, name As String) As String
        ' The name must follow whitespace and end at whitespace, / or >, so id matches neither
        ' data-id nor idx. Values may be double-quoted, single-quoted or bare.
        Dim m = Regex.Match(tag, "\s" & name & "(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+)))?(?=[\s/>])", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        ' At most one of the three groups captures anything, so joining them gives that value, or
        ' "" for a bare attribute.
        Return WebUtility.HtmlDecode(m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value)
    End Function

    ' Values are bound to @p0, @p1, ... in the order given.
    Public Shared Function Sql(query As String, ParamArray values() As Object) As DataTable
        Dim table As New DataTable
        ' The adapter opens and closes its own connection from the string on each call.
        Using da As New MySqlDataAdapter(query, DbConnection)
            For i = 0 To values.Length - 1
                da.SelectCommand.Parameters.AddWithValue("@p" & i, values(i))
            Next
            da.Fill(table)
        End Using
        Return table
    End Function

    Public Shared Function Scalar(query As String, ParamArray values() As Object) As Object
        Dim table = Sql(query, values)
        ' DBNull comes back as is, not as Nothing.
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0)(0))
    End Function

    ' A working template of inventory 1 for a test to start from, with lines given as
    ' {ordering, materialID, unitID, amount, price, discountAmount, discountPercent, vatType}; returns its TemplateID.
    Public Shared Function MakeTemplate(docType As Integer, code As String, ParamArray lines()() As Object) As Integer
        ' The insert and LAST_INSERT_ID run as one batch on one connection, so the ID is this
        ' row's. The code doubles as the name; the row gets status 1 and is inserted by staff 2
        ' for shop 1.
        Dim id = CInt(Scalar("INSERT INTO documenttemplate (TemplateShopID, DocumentTypeID, TemplateCode, TemplateName, TemplateStatus, InsertStaffID) VALUES (1, @p0, @p1, @p1, 1, 2); SELECT LAST_INSERT_ID()", docType, code))
        For Each l In lines
            ' The template ID is prepended as @p0, so each line array's eight values must follow
            ' the column order after it.
            Sql("INSERT INTO documenttemplatedetail (TemplateID, TemplateShopID, TemplateDetailOrdering, MaterialID, UnitLargeID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, VATType) VALUES (@p0, 1, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                {CObj(id)}.Concat(l).ToArray())
        Next
        Return id
    End Function

    ''' <summary>
    ''' Action 2 opens an existing template, the same URL a save redirects to.
    ''' </summary>
    Public Shared Function TemplateUrl(id As Integer, Optional action As Integer = 2) As String
        Return PageUrl & "&Action=" & action & "&DocumentID=" & id & "&DocumentShopID=1"
    End Function
End Class
