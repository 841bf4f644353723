Imports CAPDataConfiguration

''' <summary>
''' The configuration program's windows, driven through their own handlers, against the SQL Server
''' stand-in.
''' </summary>
Public Class ConfigurationProgramTests
    ''' <summary>
    ''' SQL Server's "host,port" form with port 1, where no server is expected to listen, so
    ''' connection attempts through it fail.
    ''' </summary>
    Private Const StoppedServer As String = "127.0.0.1,1"
    ''' <summary>
    ''' The exception's default message text. Each new frmSQLSetup shows it once when server
    ''' discovery fails.
    ''' </summary>
    Private Shared ReadOnly NotImplemented As String = New NotImplementedException().Message

    <Fact>
    Public Sub StartShowsTheSavedServerAfterTheDiscoveryError()
        ' With no settings file, the first form has no saved server to show, so its Server is
        ' empty.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DatabaseSettings.xml"))
        Using windows As New ModalWindows()
            Assert.Equal("", New frmSQLSetup().Server)
            Dim saved As DatabaseSettings = SaveSqlSettings()
            Assert.Equal(saved.Server, New frmSQLSetup().Server)
            ' Two forms were built, so the discovery message must have appeared exactly twice and
            ' nothing else was shown.
            Assert.Equal({NotImplemented, NotImplemented}, windows.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub SetServerSavesTheServerAndKeepsTheOtherSettings()
        SaveSqlSettings()
        Dim saved As DatabaseSettings = Nothing
        ' The Advanced dialog saves a new database name before Set Server.
        Using windows As New ModalWindows(Sub(dialog)
                                              Dim view As frmCAPDataConfiguration = DirectCast(dialog, frmCAPDataConfiguration)
                                              view.DBName = "CAPSTORE"
                                              Click(view, "btnSaveSettings_Click")
                                              saved = DatabaseSettings.GetDatabaseSetting()
                                          End Sub)
            Dim form As New frmSQLSetup()
            Click(form, "btnAdvanced_Click")
            form.Server = "OFFICE1\CAPSERVER"
            Click(form, "btnSetServer_Click")
            Assert.Equal("New Database Settings Saved", windows.Texts.Last())
        End Using
        Dim now As DatabaseSettings = DatabaseSettings.GetDatabaseSetting()
        Assert.Equal("CAPSTORE", saved.DBName)
        ' Only the server changes. The database name saved through the dialog, and every other
        ' setting, must survive Set Server.
        Assert.Equal({"OFFICE1\CAPSERVER", saved.DBName, saved.DataPath, saved.Station.ToString(), saved.UserName, saved.Password},
                     {now.Server, now.DBName, now.DataPath, now.Station.ToString(), now.UserName, now.Password})
    End Sub

    <Fact>
    Public Sub TestSaysWhetherTheConnectionWorked()
        SaveSqlSettings()
        Using windows As New ModalWindows()
            Dim form As New frmSQLSetup()
            Click(form, "btnTest_Click")
            ' Skip(1) passes over the discovery message from the constructor. One Test click shows
            ' two "Connection Worked" messages.
            Assert.Equal({"Connection Worked", "Connection Worked"}, windows.Texts.Skip(1))
            form.Password = "wrong"
            Click(form, "btnTest_Click")
            ' With a wrong password, a failed test shows two messages, at indexes 3 and 4: the SQL
            ' Server error, then a longer hint.
            Assert.StartsWith("Connection Failed. Login failed for user 'capuser'.", windows.Texts(3))
            Assert.StartsWith("Connection Failed. It's possible", windows.Texts(4))
        End Using
    End Sub

    <Fact>
    Public Sub AdvancedOpensWithTheSixSavedSettings()
        Dim saved As DatabaseSettings = SaveSqlSettings()
        ' The dialog is made anew, as when the program starts.
        CAPDataConfiguration.My.MyProject.Forms.frmCAPDataConfiguration = Nothing
        Dim shown As String() = Nothing
        Using windows As New ModalWindows(Sub(dialog)
                                              Dim view As frmCAPDataConfiguration = DirectCast(dialog, frmCAPDataConfiguration)
                                              shown = {view.Server, view.DBName, view.Datapath, view.Station.ToString(), view.UserName, view.Password}
                                          End Sub)
            Click(New frmSQLSetup(), "btnAdvanced_Click")
            ' The dialog's own text is recorded after the two discovery messages.
            Assert.Equal({NotImplemented, NotImplemented, "CAP Database Settings"}, windows.Texts)
        End Using
        Assert.Equal({saved.Server, saved.DBName, saved.DataPath, saved.Station.ToString(), saved.UserName, saved.Password}, shown)
    End Sub

    <Fact>
    Public Sub AdvancedSaveSavesTheSixSettings()
        SaveSqlSettings()
        Using windows As New ModalWindows()
            Dim form As New frmCAPDataConfiguration()
            form.Server = "OFFICE2\CAPSERVER"
            form.DBName = "CAPSTORE"
            form.Datapath = "/srv/cap"
            form.Station = 7
            form.UserName = "clerk"
            form.Password = "secret"
            Click(form, "btnSaveSettings_Click")
            Assert.Equal("New Database Settings Saved", windows.Texts.Last())
            ' A station that is not a number is shown, and nothing is saved.
            form.txtStation.Text = "abc"
            Click(form, "btnSaveSettings_Click")
            Assert.Contains("abc", windows.Texts.Last())
        End Using
        Dim now As DatabaseSettings = DatabaseSettings.GetDatabaseSetting()
        Assert.Equal({"OFFICE2\CAPSERVER", "CAPSTORE", "/srv/cap", "7", "clerk", "secret"},
                     {now.Server, now.DBName, now.DataPath, now.Station.ToString(), now.UserName, now.Password})
    End Sub

    <Fact>
    Public Sub AdvancedTestConnectionTellsWhetherItWorked()
        SaveSqlSettings()
        Using windows As New ModalWindows()
            Dim form As New frmCAPDataConfiguration()
            Click(form, "btnTestConnection_Click")
            Assert.Equal("Connection Worked", windows.Texts.Last())
            form.Server = StoppedServer
            Click(form, "btnTestConnection_Click")
            Assert.StartsWith("Connection Failed. ", windows.Texts.Last())
        End Using
    End Sub

    <Fact>
    Public Sub FolderBrowserSetsTheDataPath()
        SaveSqlSettings()
        Dim chosen As String = NewFolder()
        Dim form As frmCAPDataConfiguration = Nothing
        ' The callback fills in the folder browser's choice before it returns. It reads form
        ' through the closure, so form must be assigned before the click.
        Using windows As New ModalWindows(Sub(dialog) form.fbdDatapath.SelectedPath = chosen)
            form = New frmCAPDataConfiguration()
            Click(form, "btnBrowseDatapath_Click")
        End Using
        Assert.Equal(chosen, form.Datapath)
    End Sub

    <Fact>
    Public Sub FixStationClearsTheStationOrSaysItFailed()
        SaveSqlSettings()
        Using windows As New ModalWindows()
            Dim form As New frmCAPDataConfiguration()
            Click(form, "btnFixStation_Click")
            Assert.Equal("Station cleared", windows.Texts.Last())
            form.Server = StoppedServer
            ' Saving the stopped server first makes Fix Station use it, so the clear must fail.
            Click(form, "btnSaveSettings_Click")
            Click(form, "btnFixStation_Click")
            Assert.Equal("Clear Failed", windows.Texts.Last())
            form.txtStation.Text = ""
            Click(form, "btnFixStation_Click")
            ' An empty station cannot be converted, and the message shown names the Integer type.
            Assert.Contains("Integer", windows.Texts.Last())
        End Using
    End Sub
End Class
