''' <summary>
''' The MySQL server, database and sign-in that fMySQL connects with.
''' </summary>
Public Class mySQLdatabase
    Public Property ServerName As String
    Public Property DatabaseName As String
    Public Property UserID As String
    Public Property Password As String
    Public Property ErrorMessage As String = ""

    ''' <summary>
    ''' True when a connection to the server and database opens; else False, with ErrorMessage set.
    ''' </summary>
    Public Function Connection() As Boolean
        Dim csb As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder With {
            .Server = ServerName, .Database = DatabaseName, .UserID = UserID, .Password = Password}
        Try
            Using cnTest As New MySql.Data.MySqlClient.MySqlConnection(csb.ConnectionString)
                cnTest.Open()
            End Using
            ErrorMessage = ""
            Return True
        Catch ex As Exception
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function
End Class
