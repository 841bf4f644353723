' Settings contracts for a database connection, an FTP endpoint and a scheduled task, exchanged
' with a view through read-write properties; each also carries a message slot for text to the
' user, write-only except MessageToUser in IDatabaseSettings.
Namespace PresentationModel.Interfaces.Utilities

    Public Interface IDatabaseSettings

        Property Server As String
        Property DBName As String
        Property Datapath As String
        Property Station As Integer
        Property UserName As String
        Property Password As String

        Property MessageToUser As String

    End Interface

    Public Interface IFTPSettings

        Property Server As String
        Property UserName As String
        Property Password As String
        Property Port As Integer
        Property Directory As String
        Property CapVersion As String
        Property isFTP As Boolean
        Property Protocol As String
        WriteOnly Property Message As String


    End Interface

    Public Interface IScheduleSettings

        Property TaskName As String
        Property StartTime As TimeSpan
        Property EndTime As TimeSpan
        Property Interval As TimeSpan

        ''' <summary>
        ''' Keyed by String; the declaration fixes neither the key spelling nor that all seven days
        ''' appear.
        ''' </summary>
        Property DaysofWeek As Dictionary(Of String, Boolean)

        WriteOnly Property Message As String

    End Interface

End Namespace
