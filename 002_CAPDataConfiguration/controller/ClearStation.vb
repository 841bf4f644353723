''' <summary>
''' Clears a station's record in the saved CAP database (the Stations table of Stations.sql).
''' </summary>
Public Class ClearStation
    Public Property success As Boolean

    Public Sub New(ByVal station As Integer)
        Dim settings As DatabaseSettings = DatabaseSettings.GetDatabaseSetting()
        Try
            Using connection As New SqlConnection(TestConnection.ConnectionString(settings.Server, settings.DBName, settings.UserName, settings.Password)),
                  command As New SqlCommand("DELETE FROM Stations WHERE StationNumber = @Station", connection)
                command.Parameters.AddWithValue("@Station", station)
                connection.Open()
                command.ExecuteNonQuery()
            End Using
            success = True
        Catch ex As Exception
            success = False
        End Try
    End Sub
End Class
