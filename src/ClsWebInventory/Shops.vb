Imports System.Globalization
Imports System.Net.NetworkInformation
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    ''' <summary>
    ''' Id and name of one shop (inventory), as read from the shops table.
    ''' </summary>
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String = ""
    End Class

    ''' <summary>
    ''' One connection entry of a shop from shopipconnection. A shop may have several entries or
    ''' none.
    ''' </summary>
    Public Class IPConnection_Data
        Public IPConnection As String = ""
        Public DatabaseName As String = ""
    End Class

    ''' <summary>
    ''' Item of the day, month and year lists, where Value -1 stands for no date chosen.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Value As Integer
        Public Text As String = ""
    End Class

    Public Class Shops

        ' The inventories that a staff role may use.
        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef shops As List(Of Shop_Data), ByRef errMsg As String) As Boolean
            ' Only shops linked to the role through staffroleinventory are listed, ordered by
            ' ShopID. A role with no links gives an empty list.
            Dim dt As DataTable = objDB.List("SELECT s.ShopID, s.ShopName FROM shops s INNER JOIN staffroleinventory r ON r.ShopID=s.ShopID WHERE r.StaffRoleID=@p0 ORDER BY s.ShopID", objCnn, staffRoleID)
            ' shops is replaced by a new list, so anything the caller put in the list it passed is
            ' dropped.
            shops = New List(Of Shop_Data)
            For Each dr As DataRow In dt.Rows
                shops.Add(New Shop_Data With {.ShopID = dr("ShopID"), .ShopName = dr("ShopName")})
            Next
            ' True is returned whenever the method returns. A query error comes out as an
            ' exception, and errMsg is left as it was.
            Return True
        End Function

        ''' <summary>
        ''' Every entry of the shop is returned, in the order the database gives them, and an empty
        ''' list when there are none. errMsg is not set here.
        ''' </summary>
        Public Shared Function GetIPConnection(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByRef errMsg As String) As List(Of IPConnection_Data)
            Dim list As New List(Of IPConnection_Data)
            Dim dt As DataTable = objDB.List("SELECT IPConnection, DatabaseName FROM shopipconnection WHERE ShopID=@p0", objCnn, shopID)
            For Each dr As DataRow In dt.Rows
                list.Add(New IPConnection_Data With {.IPConnection = dr("IPConnection"), .DatabaseName = dr("DatabaseName")})
            Next
            Return list
        End Function

        Public Shared Function PingHost(ByVal host As String) As Boolean
            Try
                Using p As New Ping()
                    ' The ping waits at most 2000 ms. Any status other than Success, such as a
                    ' timeout, gives False.
                    Return p.Send(host, 2000).Status = IPStatus.Success
                End Using
            Catch ex As Exception
                ' Exceptions, for example from a host name that cannot be resolved, are turned
                ' into False so callers only deal with a Boolean.
                Return False
            End Try
        End Function

        ' Day, month and year lists; each starts with the item -1 for no date.
        Public Class DropDownListDate

            ''' <summary>
            ''' The range is inclusive at both ends: yearsBack 2 and yearsAhead 1 give four years,
            ''' from two before the current year to one after, after the "--" item. With langID 2
            ''' the Text is the year plus 543, while Value stays the plain year.
            ''' </summary>
            Public Shared Function Year(ByVal langID As Integer, ByVal yearsBack As Integer, ByVal yearsAhead As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = NoDate()
                For y As Integer = Now.Year - yearsBack To Now.Year + yearsAhead
                    list.Add(New DropDownListDate_Data With {.Value = y, .Text = If(langID = 2, y + 543, y)})
                Next
                Return list
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                ' The invariant culture's MonthNames has 13 entries with an empty last one. Only
                ' indexes 0 to 11 are read below, so both arrays give twelve names.
                Dim names() As String = If(langID = 2, "มกราคม,กุมภาพันธ์,มีนาคม,เมษายน,พฤษภาคม,มิถุนายน,กรกฎาคม,สิงหาคม,กันยายน,ตุลาคม,พฤศจิกายน,ธันวาคม".Split(","c),
                    CultureInfo.InvariantCulture.DateTimeFormat.MonthNames)
                Dim list As List(Of DropDownListDate_Data) = NoDate()
                For m As Integer = 1 To 12
                    ' Value is the month number from 1 to 12, and names is zero-based, hence m -
                    ' 1.
                    list.Add(New DropDownListDate_Data With {.Value = m, .Text = names(m - 1)})
                Next
                Return list
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim list As List(Of DropDownListDate_Data) = NoDate()
                ' Days 1 to 31 are offered for every month. Whether the chosen day exists in the
                ' chosen month is not checked here.
                For d As Integer = 1 To 31
                    list.Add(New DropDownListDate_Data With {.Value = d, .Text = d})
                Next
                Return list
            End Function

            Private Shared Function NoDate() As List(Of DropDownListDate_Data)
                ' A new list is built on each call, so each of Year, Month and Day adds to its own
                ' copy.
                Return New List(Of DropDownListDate_Data) From {New DropDownListDate_Data With {.Value = -1, .Text = "--"}}
            End Function

        End Class

    End Class
End Namespace
