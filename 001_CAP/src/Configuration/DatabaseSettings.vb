Imports System.IO
Imports System.Xml.Serialization

Namespace Configuration
    ''' <summary>
    ''' The saved database settings, kept in DatabaseSettings.xml beside the running program. Before
    ''' anything is saved every value is empty.
    ''' </summary>
    Public Class DatabaseSettings
        Private Shared ReadOnly SettingsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DatabaseSettings.xml")

        Public Property Server As String = ""
        Public Property DBName As String = ""
        Public Property DataPath As String = ""
        Public Property Station As Integer
        Public Property UserName As String = ""
        Public Property Password As String = ""

        Public Shared Function GetDatabaseSetting() As DatabaseSettings
            If Not File.Exists(SettingsFile) Then Return New DatabaseSettings
            Using reader As New StreamReader(SettingsFile)
                Return CType(New XmlSerializer(GetType(DatabaseSettings)).Deserialize(reader), DatabaseSettings)
            End Using
        End Function

        Public Sub Save()
            Using writer As New StreamWriter(SettingsFile)
                Dim serializer As New XmlSerializer(GetType(DatabaseSettings))
                serializer.Serialize(writer, Me)
            End Using
        End Sub
    End Class
End Namespace
