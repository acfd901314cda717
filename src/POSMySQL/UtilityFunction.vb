Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class FormatClass
        ''' <summary>
        ''' These defaults stay in place when the property table has no row.
        ''' </summary>
        Public CurrencyFormat As String = "#,##0.00"
        Public QtyFormat As String = "#,##0"
        Public MaterialQtyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction

        ' Number formats from the decimals kept in the property table.
        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal cnn As MySqlConnection)
            ' Only the row with the lowest PropertyID is read.
            Dim dt As DataTable = New CDBUtil().List("SELECT CurrencyDecimal, QtyDecimal, MaterialQtyDecimal FROM property ORDER BY PropertyID LIMIT 1", cnn)
            If dt.Rows.Count > 0 Then
                formatObject.CurrencyFormat = NumberFormat(dt.Rows(0)("CurrencyDecimal"))
                formatObject.QtyFormat = NumberFormat(dt.Rows(0)("QtyDecimal"))
                formatObject.MaterialQtyFormat = NumberFormat(dt.Rows(0)("MaterialQtyDecimal"))
            End If
        End Sub

        ''' <summary>
        ''' The count of decimals becomes that many zeros after the point. 2 gives "#,##0.00", and 0
        ''' or a negative count gives the whole-number "#,##0".
        ''' </summary>
        Private Function NumberFormat(ByVal decimals As Integer) As String
            If decimals > 0 Then Return "#,##0." & New String("0"c, decimals)
            Return "#,##0"
        End Function

    End Class
End Namespace
