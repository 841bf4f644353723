Imports Ionic.Zip
Imports CAP.PresentationModel.Interfaces
Imports CAP.PresentationModel.Interfaces.Utilities
Imports System.Threading
Imports CAP.PresentationModel.Interfaces.Backup
Imports CAP.PresentationModel.Interfaces.Database
Imports CAP.Utilities.SMTP
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports WinSCP

Namespace Model.Domain
Public Class Restore
#Region " Private Members "

    Private mFTPSettings As IFTPSettings
    Private mFTPClient As Utilities.FTP.FTPclient
    Private mSFTPSettings As Utilities.SFTP.SFTPSettings
    Private mSFTPClient As Utilities.SFTP.SFTPclient


#End Region

#Region "Properties"

    Public Property ZipPassword As String
    Public Property RestorePath As String
    Private Property zipList As List(Of String)

#End Region
#Region " Construction "

    ''' <summary>
    ''' Chains to the IRestore constructor first, so this overload sets RestorePath and ZipPassword
    ''' as well as the FTP settings and FTP client.
    ''' </summary>
    Sub New(ByVal pIFTPSettings As IFTPSettings, ByVal piRestore As PresentationModel.Interfaces.Backup.IRestore)
        Me.New(piRestore)
        mFTPSettings = pIFTPSettings
        mFTPClient = New Utilities.FTP.FTPclient(pIFTPSettings)
    End Sub
    Sub New(ByVal pIFTPSettings As IFTPSettings)
        mFTPSettings = pIFTPSettings
        mFTPClient = New Utilities.FTP.FTPclient(pIFTPSettings)
    End Sub
    ''' <summary>
    ''' Sets only the restore settings; mFTPSettings and mFTPClient stay Nothing, so the FTP and
    ''' SFTP methods need one of the other constructors.
    ''' </summary>
    Sub New(ByVal piRestore As PresentationModel.Interfaces.Backup.IRestore)
        RestorePath = piRestore.RestorePath
        ZipPassword = piRestore.Password
    End Sub
#End Region


    Public Function ListStringDirectory(ByVal dirpath As String) As List(Of String)
        ' A new SFTP client is built from the FTP settings on every call rather than being reused.
        mSFTPClient = New Utilities.SFTP.SFTPclient(mFTPSettings)
        Return mSFTPClient.SFtpListStringDirectory(dirpath, WinSCP.Protocol.Sftp)
    End Function

    Public Sub Download(ByVal dirpath As String)
        mSFTPClient = New Utilities.SFTP.SFTPclient(mFTPSettings)
        mSFTPClient.Download(dirpath, RestorePath)
    End Sub

    Public Function FetchFileList(RemotePath As String) As List(Of String)
        ' A leading slash is added, so the path is listed from the FTP root.
        Return mFTPClient.ListDirectory("/" & RemotePath)
    End Function
    ''' <summary>
    ''' Walks a remote listing and decides what to do with each name from its text alone, recursing
    ''' into names it treats as directories.
    ''' </summary>
    Sub DoFiles(lstFiles As List(Of String))
        Dim tmpList As List(Of String)
        Dim tstList As New List(Of Threading.Thread)
        For Each Filename As String In lstFiles
            ' Any name containing ".zip" anywhere, such as "data.zip.old", is downloaded on this
            ' thread and then extracted into RestorePath with ZipPassword.
            If Filename.Contains(".zip") Then
                RestoreFile(Filename)
                Unzip(RestorePath & "\" & Filename)
            ElseIf Filename.Contains(".") Then
                Dim t As New Threading.Thread(AddressOf RestoreFile)
                ' When 11 threads are pending, all of them are joined and the list is cleared
                ' before the 12th starts, so at most 11 downloads run at once.
                If tstList.Count > 10 Then
                    For Each th As Thread In tstList
                        th.Join()
                    Next
                    tstList.Clear()

                End If
                t.Start(Filename)
                tstList.Add(t)
            Else
                ' A name with no dot is treated as a directory: it is listed, created locally
                ' under RestorePath, and processed recursively; the recursive call joins its own
                ' threads before it returns.
                tmpList = FetchFileList(Filename)
                System.IO.Directory.CreateDirectory(RestorePath & "\" & Filename)
                DoFiles(tmpList)
            End If
        Next
        ' Waits for the last batch, so every download started here has finished when DoFiles
        ' returns.
        For Each th As Thread In tstList
            th.Join()
        Next
    End Sub

    ''' <summary>
    ''' Runs both inline and on the worker threads from DoFiles; a WebException is shown in a
    ''' message box and swallowed, so one failed file does not stop the others.
    ''' </summary>
    Private Sub RestoreFile(ByVal psFileName As String)
        Try
            mFTPClient.Download(psFileName, RestorePath & "\" & psFileName, True)
        Catch ex As System.Net.WebException
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Extracts every entry of ZipName into RestorePath, overwriting existing files, and records
    ''' matching SQL backup entries in zipList.
    ''' </summary>
    Public Function Unzip(ByVal ZipName As String, Optional ByVal Password As String = "") As UnzipResponse
        zipList = New List(Of String)
        Using srZip As New ZipFile(ZipName)
        ' An omitted or empty Password falls back to ZipPassword.
        If Password = "" Then Password = ZipPassword
        srZip.Password = Password
        For Each singleFile As ZipEntry In srZip.Entries
            ' Failures are handled per entry: the entry name is appended to unziperror.log under
            ' the extraction folder and the loop continues with the next entry.
            Try
                singleFile.Extract(RestorePath, ExtractExistingFileAction.OverwriteSilently)
                ' Entries under sqlbackup/ whose name contains the configured database name are
                ' kept, stored as full local paths.
                If singleFile.FileName.Contains("sqlbackup/" & CAP.Configuration.DatabaseSettings.GetDatabaseSetting().DBName) Then
                    Me.zipList.Add(RestorePath & "\" & singleFile.FileName)
                End If
            Catch ex As BadReadException
                Dim writer As System.IO.StreamWriter = IO.File.AppendText(RestorePath & "\unziperror.log")
                If Not (System.IO.File.Exists(RestorePath & "\unziperror.log")) Then
                    System.IO.File.Create(RestorePath & "\unziperror.log")
                End If
                writer.WriteLine("Bad Read Extracting: " & singleFile.FileName)
                writer.Close()
            Catch e As ZipException
                If Not (System.IO.File.Exists(RestorePath & "\unziperror.log")) Then
                    System.IO.File.Create(RestorePath & "\unziperror.log").Close()
                End If
                Dim writer As System.IO.StreamWriter = System.IO.File.AppendText(RestorePath & "\unziperror.log")
                writer.WriteLine("Error Extracting: " & singleFile.FileName & " " & e.Message)
                writer.Close()
            End Try
        Next
        End Using
        ' Success is returned even when entries failed; only the log file records the errors.
        Return UnzipResponse.Success  'just return success until the calling routine checks it.
    End Function
    ''' <summary>
    ''' Same steps as the first overload, but extraction, the error log and the zipList paths all
    ''' use RestoreToPath instead of RestorePath.
    ''' </summary>
    Public Function Unzip(ByVal ZipName As String, ByVal RestoreToPath As String, Optional ByVal Password As String = "") As UnzipResponse
        zipList = New List(Of String)
        Using srZip As New ZipFile(ZipName)
        If Password = "" Then Password = ZipPassword
        srZip.Password = Password
        For Each singleFile As ZipEntry In srZip.Entries
            Try
                singleFile.Extract(RestoreToPath, ExtractExistingFileAction.OverwriteSilently)
                If singleFile.FileName.Contains("sqlbackup/" & CAP.Configuration.DatabaseSettings.GetDatabaseSetting().DBName) Then
                    Me.zipList.Add(RestoreToPath & "\" & singleFile.FileName)
                End If
            Catch ex As BadReadException
                Dim writer As System.IO.StreamWriter = IO.File.AppendText(RestoreToPath & "\unziperror.log")
                If Not (System.IO.File.Exists(RestoreToPath & "\unziperror.log")) Then
                    System.IO.File.Create(RestoreToPath & "\unziperror.log")
                End If
                writer.WriteLine("Bad Read Extracting: " & singleFile.FileName)
                writer.Close()
            Catch e As ZipException
                If Not (System.IO.File.Exists(RestoreToPath & "\unziperror.log")) Then
                    System.IO.File.Create(RestoreToPath & "\unziperror.log").Close()
                End If
                Dim writer As System.IO.StreamWriter = System.IO.File.AppendText(RestoreToPath & "\unziperror.log")
                writer.WriteLine("Error Extracting: " & singleFile.FileName & " " & e.Message)
                writer.Close()
            End Try
        Next
        End Using
        Return UnzipResponse.Success  'just return success until the calling routine checks it.
    End Function
    ''' <summary>
    ''' Each archive goes through the first Unzip overload, so all of them extract into RestorePath
    ''' with ZipPassword, and zipList keeps only the last archive's matches.
    ''' </summary>
    Sub RestoreOnsite(ByVal list As List(Of String))
        For Each item As String In list
            Unzip(item)
        Next
    End Sub

    ''' <summary>
    ''' Restores the configured database from a backup file that must already be in the fixed folder
    ''' c:\sqlbackup.
    ''' </summary>
    Sub SQLRestore(ByVal fileName As String)
        Dim filePath As String = ""
        Dim folderPath As String = ""
        Try
            folderPath = "c:\sqlbackup"
            If Not System.IO.Directory.Exists(folderPath) Then
                System.IO.Directory.CreateDirectory(folderPath)
            End If
            filePath = folderPath & "\" & fileName
            ' The connection string names no database, so the session opens in the login's default
            ' database rather than the one being replaced.
            Dim connectString As String = "Data Source=" + CAP.Configuration.DatabaseSettings.GetDatabaseSetting().Server + ";User ID=" + CAP.Configuration.DatabaseSettings.GetDatabaseSetting().UserName + ";Password=" + CAP.Configuration.DatabaseSettings.GetDatabaseSetting().Password
            connectString += ";Connection Timeout=1000"
            connectString += ";MultipleActiveResultSets=False"
            Dim con As New SqlClient.SqlConnection(connectString)
            Dim cmd As New SqlClient.SqlCommand
            ' Both timeouts are in seconds, allowing a long restore to complete.
            cmd.CommandTimeout = 1000
            cmd.CommandType = CommandType.Text
            ' Closing brackets in the name are doubled, so "a]b" becomes [a]]b]; the path is
            ' passed as a parameter, and WITH REPLACE overwrites an existing database of that
            ' name.
            cmd.CommandText = "RESTORE DATABASE [" & CAP.Configuration.DatabaseSettings.GetDatabaseSetting().DBName.Replace("]", "]]") & "] FROM DISK = @filePath WITH  REPLACE;"
            cmd.Parameters.AddWithValue("@filePath", filePath)
            cmd.Connection = con
            ' Using disposes the connection and the command even if the restore throws.
            Using con
                con.Open()
                Using cmd
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' Errors appear as two message boxes, first the folder and then the full exception,
            ' and are not rethrown, so callers cannot tell that the restore failed.
            MsgBox(folderPath)
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Runs a full SMO backup of the configured database to a .bak file in c:\backup, creating the
    ''' folder if needed.
    ''' </summary>
    Private Sub BackupSQL()
        Dim backUp As New Microsoft.SqlServer.Management.Smo.Backup
        Dim servConn As New ServerConnection(CAP.Configuration.DatabaseSettings.GetDatabaseSetting().Server, Configuration.DatabaseSettings.GetDatabaseSetting().UserName, Configuration.DatabaseSettings.GetDatabaseSetting().Password)
        Dim server As New Server(servConn)
        Dim backupfolder As String = "c:\backup"
        backUp.Action = BackupActionType.Database
        backUp.Database = CAP.Configuration.DatabaseSettings.GetDatabaseSetting().DBName
        ' The eight-digit date stamp goes into the file name, so runs on the same day target the
        ' same file.
        Dim sysDate As String = Now.ToString("yyyyMMdd")
        Dim backupDevice As BackupDeviceItem
        If Not System.IO.Directory.Exists(backupfolder) Then
            System.IO.Directory.CreateDirectory(backupfolder)
        End If
        Dim fileName As String = backupfolder & "\" & CAP.Configuration.DatabaseSettings.GetDatabaseSetting().DBName & sysDate & ".bak"
        backupDevice = New BackupDeviceItem(fileName, DeviceType.File)
        backUp.Devices.Add(backupDevice)
        backUp.SqlBackup(server)
        ' Disconnects only after SqlBackup returns, since the backup uses this server connection.
        server.ConnectionContext.Disconnect()
    End Sub

End Class
End Namespace
