Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeLanguage

Namespace ClsWebInventory
    ''' <summary>
    ''' First and last name of one staff, as StaffInfo fills them.
    ''' </summary>
    Public Class Staff_Data
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
    End Class

    Public Class Staffs

        ''' <summary>
        ''' The fields of the staff object passed in are filled, so it must not be Nothing. An
        ''' unknown StaffID sets errMsg, returns False and leaves staff unchanged.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal staff As Staff_Data, ByRef errMsg As String) As Boolean
            Dim dt As DataTable = objDB.List("SELECT StaffFirstName, StaffLastName FROM staffs WHERE StaffID=@p0", objCnn, staffID)
            If dt.Rows.Count = 0 Then
                errMsg = "Staff " & staffID & " not found"
                Return False
            End If
            staff.StaffFirstName = dt.Rows(0)("StaffFirstName")
            staff.StaffLastName = dt.Rows(0)("StaffLastName")
            Return True
        End Function

    End Class

    Public Class InventoryUtil

        ' The text at that index, or the default text when the list has none there.
        Public Shared Function GetLangText(ByVal list As List(Of Language_Data), ByVal index As Integer, ByVal defaultText As String) As String
            ' A Nothing list, an index below 0 or at or past the end, or an empty Lang text all
            ' give defaultText. For example, a list of three with index 3 returns defaultText.
            If list IsNot Nothing AndAlso index >= 0 AndAlso index < list.Count AndAlso list(index).Lang <> "" Then Return list(index).Lang
            Return defaultText
        End Function

    End Class
End Namespace
