''' <summary>
''' Puts the saved database settings into the view.
''' </summary>
Public Class LoadDatabaseSettings
    Public Sub New(ByVal view As IDatabaseSettings)
        Dim settings As DatabaseSettings = DatabaseSettings.GetDatabaseSetting()
        view.Server = settings.Server
        view.DBName = settings.DBName
        view.Datapath = settings.DataPath
        view.Station = settings.Station
        view.UserName = settings.UserName
        view.Password = settings.Password
    End Sub
End Class
