Imports Ionic.Zip
Imports CAP.PresentationModel.Interfaces.Backup

Public Class RestoreTests
    ''' <summary>
    ''' A minimal IRestore that supplies the target folder and the archive password. The password
    ''' defaults to an empty string.
    ''' </summary>
    Private Class RestoreInfo
        Implements IRestore
        Public Property RestorePath As String Implements IRestore.RestorePath
        Public Property Password As String = "" Implements IRestore.Password
    End Class

    Private Shared Function MakeZip(ByVal archiveFile As String, ByVal entryName As String, Optional ByVal password As String = Nothing) As String
        Using archive As New ZipFile()
            ' With no compression, the entry text is stored as plain bytes. UnzipLogsABadEntry
            ' depends on this to find and corrupt it.
            archive.CompressionLevel = Ionic.Zlib.CompressionLevel.None
            ' A Nothing password leaves the entry unencrypted.
            archive.Password = password
            archive.AddEntry(entryName, "content of " & entryName)
            archive.Save(archiveFile)
        End Using
        Return archiveFile
    End Function

    <Fact>
    Public Sub ListStringDirectoryListsAnSftpFolderAndDownloadBringsIt()
        Dim remote As String = RemoteFolder(SftpRoot, "listing")
        File.WriteAllText(Path.Combine(remote, "a.txt"), "a")
        File.WriteAllText(Path.Combine(remote, "b.txt"), "b")
        Dim restorePath As String = NewFolder()
        Dim restore As New Restore(TransferSettings(False, ""), New RestoreInfo With {.RestorePath = restorePath})
        ' ListStringDirectory takes the remote folder with a leading slash and returns bare file
        ' names.
        Assert.Equal({"a.txt", "b.txt"}, restore.ListStringDirectory("/listing").OrderBy(Function(name) name))
        restore.Download("/listing")
        Assert.Equal("b", File.ReadAllText(Path.Combine(restorePath, "b.txt")))
    End Sub

    <Fact>
    Public Sub FetchFileListAndDoFilesBringAnFtpTreeAndUnzipIt()
        Dim remote As String = RemoteFolder(FtpRoot, "restore")
        File.WriteAllText(Path.Combine(remote, "a.txt"), "a")
        Directory.CreateDirectory(Path.Combine(remote, "sub"))
        File.WriteAllText(Path.Combine(remote, "sub", "c.txt"), "c")
        MakeZip(Path.Combine(remote, "b.zip"), "inner.txt")
        Dim restorePath As String = NewFolder()
        Dim restore As New Restore(TransferSettings(True, ""), New RestoreInfo With {.RestorePath = restorePath})
        ' FetchFileList returns paths under "restore", including the subfolder. DoFiles keeps that
        ' tree under RestorePath and extracts zip contents into RestorePath itself, which is why
        ' inner.txt lands one level up.
        restore.DoFiles(restore.FetchFileList("restore"))
        Assert.Equal("a", File.ReadAllText(Path.Combine(restorePath, "restore", "a.txt")))
        Assert.Equal("c", File.ReadAllText(Path.Combine(restorePath, "restore", "sub", "c.txt")))
        Assert.Equal("content of inner.txt", File.ReadAllText(Path.Combine(restorePath, "inner.txt")))
        Using windows As New ModalWindows()
            restore.DoFiles(New List(Of String) From {"restore/missing.txt"})
            ' A missing file must show exactly one message, and it carries FTP reply code 550.
            Assert.Contains("550", Assert.Single(windows.Texts))
        End Using
    End Sub

    <Fact>
    Public Sub UnzipAndRestoreOnsiteExtractTheArchives()
        Dim folder As String = NewFolder()
        Dim other As String = NewFolder()
        Dim restore As New Restore(New RestoreInfo With {.RestorePath = folder})
        ' With only the archive given, Unzip extracts into RestorePath, even though the archive
        ' lies in another folder.
        Assert.Equal(UnzipResponse.Success, restore.Unzip(MakeZip(Path.Combine(other, "one.zip"), "one.txt")))
        ' The three-argument form extracts into the given folder with the given password, and an
        ' empty password opens an unencrypted archive.
        Assert.Equal(UnzipResponse.Success, restore.Unzip(MakeZip(Path.Combine(folder, "two.zip"), "two.txt"), other, ""))
        ' RestoreOnsite extracts each listed archive into RestorePath.
        restore.RestoreOnsite(New List(Of String) From {Path.Combine(folder, "two.zip")})
        Assert.Equal("content of one.txt", File.ReadAllText(Path.Combine(folder, "one.txt")))
        Assert.Equal("content of two.txt", File.ReadAllText(Path.Combine(other, "two.txt")))
        Assert.Equal("content of two.txt", File.ReadAllText(Path.Combine(folder, "two.txt")))

        ' A password-protected archive opens with the given password, else with the restore's own.
        restore.Unzip(MakeZip(Path.Combine(other, "three.zip"), "three.txt", "zip-pw"), other, "zip-pw")
        Assert.Equal("content of three.txt", File.ReadAllText(Path.Combine(other, "three.txt")))
        Dim locked As New Restore(New RestoreInfo With {.RestorePath = folder, .Password = "zip-pw"})
        locked.RestoreOnsite(New List(Of String) From {MakeZip(Path.Combine(other, "four.zip"), "four.txt", "zip-pw")})
        Assert.Equal("content of four.txt", File.ReadAllText(Path.Combine(folder, "four.txt")))
    End Sub

    <Fact>
    Public Sub UnzipLogsABadEntry()
        Dim folder As String = NewFolder()
        Dim badZip As String = MakeZip(Path.Combine(NewFolder(), "bad.zip"), "bad.txt")
        Dim bytes As Byte() = File.ReadAllBytes(badZip)
        ' Because the entry is stored uncompressed, its text can be found in the raw bytes.
        ' Changing one byte breaks the entry's CRC, so extraction fails.
        Dim content As Integer = Text.Encoding.ASCII.GetString(bytes).IndexOf("content of")
        bytes(content) = AscW("X"c)
        File.WriteAllBytes(badZip, bytes)
        Dim restore As New Restore(New RestoreInfo With {.RestorePath = folder})
        restore.Unzip(badZip)
        ' The failure is written to unziperror.log in RestorePath, naming the entry.
        Assert.StartsWith("Error Extracting: bad.txt", File.ReadAllText(Path.Combine(folder, "unziperror.log")))
    End Sub

    <Fact>
    Public Sub SQLRestoreRestoresFromTheBackupFileOrShowsTheError()
        SaveSqlSettings()
        File.WriteAllText("c:/sqlbackup/CAP.bak", "backup")
        Dim restore As New Restore(New RestoreInfo With {.RestorePath = NewFolder()})
        Using windows As New ModalWindows()
            restore.SQLRestore("CAP.bak")
            Assert.Empty(windows.Texts)
            restore.SQLRestore("missing.bak")
            Assert.Equal("c:\sqlbackup", windows.Texts(0))
            ' The second message carries SQL Server's error for the missing backup file.
            Assert.Contains("Cannot open backup device 'c:\sqlbackup\missing.bak'", windows.Texts(1))
        End Using
    End Sub
End Class
