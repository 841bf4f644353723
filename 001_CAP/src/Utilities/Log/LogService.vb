Imports System.IO

Namespace Utilities.Log
    Public Class LogService
        Public Shared logFilename As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CAP.log")

        ''' <summary>
        ''' Writes one line to the writer; callers open it with File.AppendText(logFilename).
        ''' </summary>
        Public Shared Sub Log(ByVal logMessage As String, ByVal at As String, ByVal writer As TextWriter)
            writer.WriteLine(logMessage.Trim() & " " & at)
        End Sub
    End Class
End Namespace
