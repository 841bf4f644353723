''' <summary>
''' Saves the view's settings, so that DatabaseSettings.GetDatabaseSetting returns them from then on.
''' </summary>
Public Class SaveDatabaseSettings
    Public Sub New(ByVal view As IDatabaseSettings)
        Dim settings As New DatabaseSettings With {
            .Server = view.Server,
            .DBName = view.DBName,
            .DataPath = view.Datapath,
            .Station = view.Station,
            .UserName = view.UserName,
            .Password = view.Password}
        settings.Save()
    End Sub
End Class
