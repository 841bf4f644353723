Imports System.IO
Imports System.Xml.Serialization

Namespace Configuration
    ''' <summary>
    ''' The backup settings, kept in BackupSettings.xml in the data path.
    ''' </summary>
    Public Class BackupSettings
        Public Property OnSiteDirectory As String = ""

        Public Shared Function Load() As BackupSettings
            Dim settingsFile As String = Path.Combine(DatabaseSettings.GetDatabaseSetting().DataPath, "BackupSettings.xml")
            If Not File.Exists(settingsFile) Then Return New BackupSettings
            Using reader As New StreamReader(settingsFile)
                Return CType(New XmlSerializer(GetType(BackupSettings)).Deserialize(reader), BackupSettings)
            End Using
        End Function
    End Class
End Namespace
