Imports Ionic.Zip
Imports CAP.Utilities.Encryption
Imports CAP.Utilities.Log

Public Class BackupTests
    ''' <summary>
    ''' Built once per test in the same yyyyMMdd form as the expected archive, folder and
    ''' database-backup names that the assertions below build from it.
    ''' </summary>
    Private ReadOnly Today As String = Now.ToString("yyyyMMdd")

    ''' <summary>A folder under location with two data files and one file of each kind left out.</summary>
    Private Shared Function DataFolder(ByVal location As String) As List(Of String)
        Dim folder As String = Path.Combine(location, "data")
        Directory.CreateDirectory(folder)
        ' The .dat files are the only ones later assertions expect inside an archive made from
        ' this folder; the .mdf, .ldf, .sdf and .zip files are here so that those tests prove such
        ' files are left out.
        For Each name As String In {"sales.dat", "items.dat", "cap.mdf", "cap.ldf", "cap.sdf", "old.zip"}
            File.WriteAllText(Path.Combine(folder, name), "content of " & name)
        Next
        ' Returned as a one-item list so callers can add more folders, as the first test does, and
        ' pass it to the Backup constructor overloads that take a folder list.
        Return New List(Of String) From {folder}
    End Function

    Private Shared Function EntryNames(ByVal archiveFile As String) As String()
        Using archive As ZipFile = ZipFile.Read(archiveFile)
            ' Keeps only the text after the last slash, so "data/sales.dat" becomes "sales.dat"
            ' and a name with no slash stays whole (LastIndexOf gives -1, plus 1 is 0). Sorting
            ' makes the comparison independent of the order in which entries were added.
            Return archive.Entries.Select(Function(entry) entry.FileName.Substring(entry.FileName.LastIndexOf("/") + 1)).OrderBy(Function(name) name).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub AiArchivesAndEncryptsTheFoldersFilesAndLogsEachStep()
        SaveSqlSettings()
        Dim location As String = Path.Combine(NewFolder(), "shop")
        ' The log goes under the location, so the lines read back at the end come only from this
        ' run.
        LogService.logFilename = Path.Combine(location, "cap.log")
        Dim folders As List(Of String) = DataFolder(location)
        ' A read-only file in a folder outside the location keeps its name and its attributes.
        Dim outside As String = NewFolder()
        File.WriteAllText(Path.Combine(outside, "outside.dat"), "outside")
        File.SetAttributes(Path.Combine(outside, "outside.dat"), FileAttributes.ReadOnly)
        folders.Add(outside)
        Dim sftpFolder As String = RemoteFolder(SftpRoot, "archive")
        ' TransferSettings(False, ...) points at the SFTP server: the encrypted archive is
        ' expected in sftpFolder, under SftpRoot.
        Dim backup As New Backup(True, TransferSettings(False, "archive"), location, folders, "")
        Dim progress As New ProgressBar()
        backup.ai(False, progress, location)

        Dim backupZip As String = Path.Combine(location, "Backup" & Today & ".zip")
        Assert.Equal({"items.dat", "outside.dat", "sales.dat"}, EntryNames(backupZip))
        Assert.Equal(FileAttributes.ReadOnly, File.GetAttributes(Path.Combine(outside, "outside.dat")) And FileAttributes.ReadOnly)
        Assert.True(File.Exists(Path.Combine(sftpFolder, "Backup" & Today & ".zip.cap")))
        ' The progress bar must be driven all the way to its maximum by the end of the run.
        Assert.Equal(progress.Maximum, progress.Value)
        Dim aes As New EncryptionService()
        aes.EncryptOrDecryptFile(backupZip & ".cap", Path.Combine(location, "decrypted"), aes.CreateKey("<ENCRYPTION_PASSPHRASE>"), aes.CreateIV("<ENCRYPTION_PASSPHRASE>"), EncryptionService.CryptoAction.ActionDecrypt, Nothing)
        Assert.Equal(File.ReadAllBytes(backupZip), File.ReadAllBytes(Path.Combine(location, "decrypted")))
        Assert.NotEqual(File.ReadAllBytes(backupZip), File.ReadAllBytes(backupZip & ".cap"))
        Dim log As String() = File.ReadAllLines(LogService.logFilename)
        ' Each log line is cut after its first " at", so "Start zipping file at 10:00" becomes
        ' "Start zipping file at". The check then covers the order of the steps, with archive
        ' creation nested inside zipping, but not the times.
        Assert.Equal({"Start zipping file at", "Start Creating Archive at", "Start ZipArchive at", "Finish ZipArchive at", "Finish Creating Archive at",
                      "Finish zipping the file at", "Start encrypting the file at", "Finish encrypting the file at",
                      "Start uploading the file at", "Finish uploading the file at"},
                     log.Select(Function(line) line.Substring(0, line.IndexOf(" at ") + 3)))
    End Sub

    <Fact>
    Public Sub AiUploadsOverSftpAndFTPUploadOverFtp()
        SaveSqlSettings()
        Dim location As String = NewFolder()
        Dim sftpFolder As String = RemoteFolder(SftpRoot, "upload")
        ' This overload takes the folder list before the location. A Nothing progress bar is
        ' accepted by ai on the next line.
        Dim backup As New Backup(True, TransferSettings(False, "upload"), DataFolder(location), location, "")
        backup.ai(False, Nothing, location)
        Assert.Equal(File.ReadAllBytes(Path.Combine(location, "Backup" & Today & ".zip.cap")), File.ReadAllBytes(Path.Combine(sftpFolder, "Backup" & Today & ".zip.cap")))

        Dim ftpFolder As String = RemoteFolder(FtpRoot, "upload")
        backup = New Backup(True, TransferSettings(True, "upload"), DataFolder(location), location, "")
        ' With FTP settings, FTPUpload puts the two data files up one by one, not as an archive,
        ' and the excluded kinds are skipped here too.
        backup.FTPUpload(True)
        Assert.Equal({"items.dat", "sales.dat"}, Directory.GetFiles(ftpFolder).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
    End Sub

    <Fact>
    Public Sub DeleteBackupKeepsTheNewestThirtyAndDeletesTheOnsiteCopies()
        Dim saved As DatabaseSettings = SaveSqlSettings()
        Dim onsite As String = NewFolder()
        ' The onsite folder is found through BackupSettings.xml in the saved DataPath, so
        ' DeleteBackup prunes that copy as well as the remote one.
        File.WriteAllText(Path.Combine(saved.DataPath, "BackupSettings.xml"), "<BackupSettings><OnSiteDirectory>" & onsite & "</OnSiteDirectory></BackupSettings>")
        Dim remote As String = RemoteFolder(SftpRoot, "prune/store1")
        ' Zero-padded day numbers make name order the same as age order. The number 32 only makes
        ' a 32nd distinct name.
        For day As Integer = 1 To 32
            File.WriteAllText(Path.Combine(remote, "Backup202601" & day.ToString("00") & ".zip.cap"), "")
            File.WriteAllText(Path.Combine(onsite, "Backup202601" & day.ToString("00") & ".zip.cap"), "")
        Next
        Dim backup As New Backup(True, TransferSettings(False, "prune/store1"), New List(Of String), NewFolder(), "")
        backup.DeleteBackup(False)
        ' Range(3, 30) yields days 03 to 32, so the two oldest names, 01 and 02, must be gone from
        ' both places.
        Dim expected As String() = Enumerable.Range(3, 30).Select(Function(day) "Backup202601" & day.ToString("00") & ".zip.cap").ToArray()
        Assert.Equal(expected, Directory.GetFiles(remote).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
        Assert.Equal(expected, Directory.GetFiles(onsite).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
    End Sub

    <Fact>
    Public Sub CopyFileCopiesIntoTheDaysBackupFolder()
        Dim location As String = NewFolder()
        File.WriteAllText(Path.Combine(location, "sales.dat"), "sales")
        Dim backup As New Backup(False, New SFTPSettings(), location, New List(Of String), "")
        ' The full source path. The copy must land in a "Backup" plus date folder under the
        ' location, keeping the file name.
        backup.CopyFile(location & "\sales.dat")
        Assert.Equal("sales", File.ReadAllText(Path.Combine(location, "Backup" & Today, "sales.dat")))
    End Sub

    <Fact>
    Public Sub ZipWritesTheListedFilesIntoOneArchive()
        Dim location As String = NewFolder()
        Dim backup As New Backup(True, New SFTPSettings(), location, DataFolder(location), "")
        backup.zip("files.zip", location, "zip-pw")
        Assert.Equal({"items.dat", "sales.dat"}, EntryNames(Path.Combine(location, "files.zip")))
        Using archive As ZipFile = ZipFile.Read(Path.Combine(location, "files.zip"))
            ' A password given to zip must encrypt every entry.
            Assert.All(archive.Entries, Sub(entry) Assert.True(entry.UsesEncryption))
        End Using
    End Sub

    <Fact>
    Public Sub Pro9BacksTheDatabaseUpFirstAndAddsItToTheBackup()
        SaveSqlSettings()
        Dim location As String = NewFolder()
        Using windows As New ModalWindows()
            Dim backup As New Backup(True, New SFTPSettings With {.CapVersion = "Pro9"}, location, DataFolder(location), "")
            backup.zip("pro9.zip", location)
            ' No message window may appear, so the database backup step must finish without
            ' reporting an error.
            Assert.Empty(windows.Texts)
        End Using
        ' For Pro9, the database backup file named CAP plus the date sits in the archive next to
        ' the data files.
        Assert.Equal({"CAP" & Today & ".bak", "items.dat", "sales.dat"}, EntryNames(Path.Combine(location, "pro9.zip")))
    End Sub
End Class
