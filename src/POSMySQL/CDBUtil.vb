Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil

        ' Opens the database of the settings, or the given server and database with the settings' user.
        Public Function EstablishConnection(Optional ByVal server As String = Nothing, Optional ByVal dbName As String = Nothing) As MySqlConnection
            ' If() takes the configured value only when the argument is Nothing, so an empty
            ' string is used as given. User and password always come from the settings.
            Dim cnn As New MySqlConnection("Server=" & If(server, ConfigurationManager.AppSettings("DBServer")) & ";Database=" & If(dbName, ConfigurationManager.AppSettings("DBName")) & _
                ";Uid=" & ConfigurationManager.AppSettings("DBUser") & ";Pwd=" & ConfigurationManager.AppSettings("DBPassword") & ";CharSet=utf8mb4;SslMode=None")
            ' The connection comes back already open and belongs to the caller, who must close it.
            ' List and sqlExecute neither open nor close it.
            cnn.Open()
            Return cnn
        End Function

        ' Values are bound to @p0, @p1, ... in the order given.
        Private Function NewCommand(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function

        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            ' Because the connection is already open, Fill leaves it open afterwards, so several
            ' calls can share one connection.
            Using da As New MySqlDataAdapter(NewCommand(sql, cnn, values))
                da.Fill(dt)
            End Using
            Return dt
        End Function

        Public Function sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As Integer
            ' Returns the count of rows the statement affected, as ExecuteNonQuery reports it.
            Return NewCommand(sql, cnn, values).ExecuteNonQuery()
        End Function

    End Class
End Namespace
