Public Enum TestConnectionResult
    Success
    Failure
End Enum

''' <summary>
''' Opens a connection with the view's settings and tells the view whether it worked.
''' </summary>
Public Class TestConnection
    Public Property result As TestConnectionResult

    Public Sub New(ByVal view As IDatabaseSettings)
        Try
            Using connection As New SqlConnection(ConnectionString(view.Server, view.DBName, view.UserName, view.Password))
                connection.Open()
            End Using
            result = TestConnectionResult.Success
            view.MessageToUser = "Connection Worked"
        Catch ex As Exception
            result = TestConnectionResult.Failure
            view.MessageToUser = "Connection Failed. " & ex.Message
        End Try
    End Sub

    Friend Shared Function ConnectionString(ByVal server As String, ByVal dbName As String, ByVal userName As String, ByVal password As String) As String
        Dim builder As New SqlConnectionStringBuilder()
        builder.DataSource = server
        builder.InitialCatalog = dbName
        builder.UserID = userName
        builder.Password = password
        Return builder.ConnectionString
    End Function
End Class
