Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The local servers (see .ci/servers), the SQL Server stand-in and fresh folders.
''' </summary>
Public Module TestSupport
    Public Const SqlUser As String = "capuser"
    Public Const SqlPassword As String = "cappass"
    Public ReadOnly SqlPort As Integer = CInt(Setting("CAP_SQL_PORT", "14330"))
    Public ReadOnly SftpRoot As String = Setting("CAP_SFTP_ROOT", "/srv/cap-sftp")
    Public ReadOnly FtpRoot As String = Setting("CAP_FTP_ROOT", "/srv/cap-ftp")
    Private mSqlServer As SqlServer.TdsServer

    Public Function Setting(ByVal name As String, ByVal defaultValue As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Public Function TransferSettings(ByVal isFtp As Boolean, ByVal directory As String) As SFTPSettings
        Return New SFTPSettings With {
            .Server = Setting("CAP_TRANSFER_HOST", "127.0.0.1"),
            .Port = CInt(If(isFtp, Setting("CAP_FTP_PORT", "2121"), Setting("CAP_SFTP_PORT", "2222"))),
            .UserName = Setting("CAP_TRANSFER_USER", "capbackup"),
            .Password = Setting("CAP_TRANSFER_PASSWORD", "capbackup-pw"),
            .Directory = directory,
            .isFTP = isFtp}
    End Function

    ''' <summary>A fresh folder under a server's root that the transfer user may write in.</summary>
    Public Function RemoteFolder(ByVal root As String, ByVal name As String) As String
        Dim folder As String = Path.Combine(root, name)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
        Process.Start("chown", Setting("CAP_TRANSFER_USER", "capbackup") & " " & folder).WaitForExit()
        Return folder
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "captest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Saves database settings that point at the SQL Server stand-in, started once in this folder.
    ''' The code backs up to and restores from c:\sqlbackup, which MONO_IOMAP maps to c:/sqlbackup
    ''' here, in the folder the stand-in shares.
    ''' </summary>
    Public Function SaveSqlSettings(Optional ByVal password As String = SqlPassword, Optional ByVal port As Integer = 0) As DatabaseSettings
        If mSqlServer Is Nothing Then
            mSqlServer = New SqlServer.TdsServer(SqlPort, SqlUser, SqlPassword, "CAP")
            mSqlServer.Start()
            Directory.CreateDirectory("c:/sqlbackup")
        End If
        Dim settings As New DatabaseSettings With {
            .Server = "127.0.0.1," & If(port = 0, SqlPort, port), .DBName = "CAP", .DataPath = NewFolder(),
            .Station = 4, .UserName = SqlUser, .Password = password}
        settings.Save()
        Return settings
    End Function

    ''' <summary>Runs a form's own event handler, as a click on its control does.</summary>
    Public Sub Click(ByVal form As Form, ByVal handler As String)
        form.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
    End Sub
End Module

''' <summary>
''' While it lives, answers every modal window that opens (message boxes, dialogs) and closes it,
''' keeping the text each one showed.
''' </summary>
Public Class ModalWindows
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly mSeen As New HashSet(Of Form)
    Private ReadOnly mAnswer As Action(Of Form)
    Private ReadOnly mTimer As Threading.Timer

    Public Sub New(Optional ByVal answer As Action(Of Form) = Nothing)
        mAnswer = answer
        mTimer = New Threading.Timer(AddressOf CloseOpen, Nothing, 100, 100)
    End Sub

    Private Sub CloseOpen(ByVal state As Object)
        SyncLock Texts
            For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If form.Modal AndAlso mSeen.Add(form) Then
                    Dim text As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Texts.Add(If(text Is Nothing, form.Text, CStr(text.GetValue(form))))
                    form.BeginInvoke(Sub()
                                         If mAnswer IsNot Nothing AndAlso text Is Nothing Then mAnswer(form)
                                         form.Close()
                                     End Sub)
                End If
            Next
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class
