Imports CAP.Utilities.Log

Public Class SFTPclientTests
    <Fact>
    Public Sub UploadListDownloadOverSftpAndPruneOverFtp()
        Dim remote As String = RemoteFolder(SftpRoot, "client")
        Dim local As String = NewFolder()
        File.WriteAllText(Path.Combine(local, "report.txt"), "report")
        Dim client As New SFTPclient(TransferSettings(False, ""))
        ' Upload returns True on success, and the remote folder is given with a trailing slash.
        Assert.True(client.Upload(Path.Combine(local, "report.txt"), "/client/", WinSCP.Protocol.Sftp))
        Assert.Equal({"report.txt"}, client.SFtpListStringDirectory("/client"))
        Dim target As String = NewFolder()
        Assert.True(client.Download("/client/report.txt", target, WinSCP.Protocol.Sftp))
        Assert.Equal("report", File.ReadAllText(Path.Combine(target, "report.txt")))

        SaveSqlSettings()
        Dim ftpRemote As String = RemoteFolder(FtpRoot, "prune")
        For day As Integer = 1 To 31
            ' Thirty-one zero-padded names sort oldest first, so pruning down to 30 must remove
            ' exactly the day 01 name.
            File.WriteAllText(Path.Combine(ftpRemote, "Backup202601" & day.ToString("00") & ".zip.cap"), "")
        Next
        Assert.True(New SFTPclient(TransferSettings(True, "")).SFTPDelete("prune", WinSCP.Protocol.Ftp))
        Assert.Equal(30, Directory.GetFiles(ftpRemote).Length)
        Assert.False(File.Exists(Path.Combine(ftpRemote, "Backup20260101.zip.cap")))

        ' A folder the user may not delete in: the failed removal ends the prune.
        Dim locked As String = Path.Combine(SftpRoot, "locked")
        If Directory.Exists(locked) Then Directory.Delete(locked, True)
        Directory.CreateDirectory(locked)
        For day As Integer = 1 To 31
            File.WriteAllText(Path.Combine(locked, "Backup202601" & day.ToString("00") & ".zip.cap"), "")
        Next
        Assert.False(client.SFTPDelete("locked", WinSCP.Protocol.Sftp))
        ' SFTPDelete returns False and all 31 files are still there, so no file was removed.
        Assert.Equal(31, Directory.GetFiles(locked).Length)
    End Sub

    <Fact>
    Public Sub FtpDownloadToAFileInfoGoesThroughFtpWebRequest()
        Dim remote As String = RemoteFolder(FtpRoot, "fileinfo")
        File.WriteAllText(Path.Combine(remote, "report.txt"), "report")
        Dim settings As SFTPSettings = TransferSettings(True, "")
        Dim client As New SFTPclient("ftp://" & settings.Server & ":" & settings.Port, settings.UserName, settings.Password, settings.Port.ToString(), "")
        Dim target As New FileInfo(Path.Combine(NewFolder(), "report.txt"))
        Assert.True(client.Download("/fileinfo/report.txt", target))
        Assert.Equal("report", File.ReadAllText(target.FullName))
        ' A second download to an existing file must throw. A fresh FileInfo is passed for the
        ' same path instead of target, whose state was first read before the file existed.
        Assert.Throws(Of ApplicationException)(Function() client.Download("/fileinfo/report.txt", New FileInfo(target.FullName)))
        ' Overwriting a longer file leaves only the downloaded bytes.
        File.WriteAllText(target.FullName, "an older and longer report")
        Using windows As New ModalWindows()
            Assert.True(client.Download(New CAP.Utilities.FTP.FTPfileInfo With {.FullName = "/fileinfo/report.txt"}, target.FullName, True))
        End Using
        Assert.Equal("report", File.ReadAllText(target.FullName))
    End Sub

    <Fact>
    Public Sub UploadWithAWrongPasswordReturnsFalseAndLogsIt()
        Dim local As String = NewFolder()
        File.WriteAllText(Path.Combine(local, "report.txt"), "report")
        LogService.logFilename = Path.Combine(local, "cap.log")
        Dim settings As SFTPSettings = TransferSettings(False, "")
        settings.Password = "wrong"
        Using windows As New ModalWindows()
            ' A wrong password makes Upload return False after showing exactly one message, not
            ' throw.
            Assert.False(New SFTPclient(settings).Upload(Path.Combine(local, "report.txt"), "/"))
            Assert.Single(windows.Texts)
        End Using
        Assert.StartsWith("FTP or SFTP authentication failed! at ", File.ReadAllText(LogService.logFilename))
    End Sub
End Class
