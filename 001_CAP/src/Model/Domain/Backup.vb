Imports Ionic.Zip
Imports WinSCP
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.IO

Imports CAP.DomainModel
Imports CAP.Configuration
Imports CAP.Utilities.FTP
Imports CAP.Utilities.SFTP
Imports CAP.PresentationModel.Interfaces.Utilities
Imports CAP.Utilities
Imports CAP.Utilities.Log
Imports CAP.Utilities.Encryption


Namespace Model.Domain

    ''' <summary>
    ''' Collects the files to back up (plus, when CapVersion is "Pro9", a fresh SQL Server .bak),
    ''' then either archives and encrypts them into one .cap file or leaves them as separate files,
    ''' and uploads the result through SFTPclient; ai runs these steps in that order.
    ''' </summary>
    Public Class Backup
        ''' <summary>
        ''' Shared with SFTPclient; when mZip is False, BuildFileList appends a dated folder name to
        ''' Directory on the settings object passed in.
        ''' </summary>
        Private mFTPSettings As IFTPSettings
        ''' <summary>
        ''' True makes ai archive and encrypt the list; False copies to a dated local folder and a
        ''' dated remote folder instead.
        ''' </summary>
        Private mZip As Boolean
        ''' <summary>
        ''' Full paths of the files to send; after ai has zipped them it holds only the single .cap
        ''' path.
        ''' </summary>
        Private mBackupList As List(Of String)
        ''' <summary>
        ''' Target folder for CopyFile; set only by the constructors that receive a local directory.
        ''' </summary>
        Private mLocalDirectory As String
        Private mFailedList As List(Of String)
        ''' <summary>
        ''' Used by zip when its Password argument is empty.
        ''' </summary>
        Private mZipPassword As String

        ''' <summary>
        ''' The SQL backup runs first so its .bak path is already in mBackupList when BuildFileList
        ''' adds the folder contents; .bak ends in none of .ldf, .mdf, .sdf or .zip, so the final
        ''' filter keeps it.
        ''' </summary>
        Public Sub New(Zip As Boolean, ByVal pIFTPSettings As IFTPSettings, ByVal backupList As List(Of String), ByVal sLocalDirectory As String, password As String)

            mFTPSettings = pIFTPSettings

            mZip = Zip
            mBackupList = New List(Of String)
            ' The database backup runs synchronously inside the constructor, so building the
            ' object can take as long as the backup itself.
            If pIFTPSettings.CapVersion = "Pro9" Then
                Dim SqlbackupFileName As String

                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Start SQL backup ", "at " + DateTime.Now, logfile)
                End Using

                SqlbackupFileName = SQLBackup()
                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Finish SQL backup ", "at " + DateTime.Now, logfile)
                End Using
                ' SQLBackup returns the planned path even if the backup failed, or an empty string
                ' if it failed before the path was built.
                mBackupList.Add(SqlbackupFileName)
            End If
            If Zip Then
                mLocalDirectory = sLocalDirectory
            Else
                ' Without zipping, files go into a per-day subfolder: "D:\Out" becomes
                ' "D:\Out\Backup" followed by the date as yyyyMMdd.
                mLocalDirectory = sLocalDirectory + "\Backup" + Now.ToString("yyyyMMdd")
            End If
            ' BuildFileList reads mZip and mFTPSettings, so both must be assigned before this
            ' call.
            BuildFileList(backupList)
            mZipPassword = password
        End Sub


        ''' <summary>
        ''' Same steps as the first constructor, but mLocalDirectory stays Nothing, so CopyFile has
        ''' no target folder on such an instance.
        ''' </summary>
        Public Sub New(Zip As Boolean, ByVal pIFTPSettings As IFTPSettings, ByVal backupList As List(Of String), password As String)

            mFTPSettings = pIFTPSettings

            mZip = Zip
            mBackupList = New List(Of String)
            If pIFTPSettings.CapVersion = "Pro9" Then
                Dim SqlbackupFileName As String

                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Start SQL backup ", "at " + DateTime.Now, logfile)
                End Using

                SqlbackupFileName = SQLBackup()
                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Finish SQL backup ", "at " + DateTime.Now, logfile)
                End Using
                mBackupList.Add(SqlbackupFileName)
            End If

            BuildFileList(backupList)
            mZipPassword = password
        End Sub


        ''' <summary>
        ''' Parameter order differs from the first constructor (directory before list); the password
        ''' and directory are set before the SQL backup, and the resulting state is the same.
        ''' </summary>
        Public Sub New(Zip As Boolean, ByVal pIFTPSettings As IFTPSettings, ByVal sLocalDirectory As String, ByVal backupList As List(Of String), password As String)
            mFTPSettings = pIFTPSettings
            mZip = Zip
            mBackupList = New List(Of String)
            mZipPassword = password
            If Zip Then
                mLocalDirectory = sLocalDirectory
            Else
                mLocalDirectory = sLocalDirectory + "\Backup" + Now.ToString("yyyyMMdd")
            End If

            If pIFTPSettings.CapVersion = "Pro9" Then
                Dim SqlbackupFileName As String
                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Start SQL backup ", "at " + DateTime.Now, logfile)
                End Using

                SqlbackupFileName = SQLBackup()
                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Finish SQL backup ", "at " + DateTime.Now, logfile)
                End Using
                mBackupList.Add(SqlbackupFileName)
            End If

            BuildFileList(backupList)

        End Sub

        ''' <summary>
        ''' Uploads every path in mBackupList to one remote folder; isFtp selects plain FTP,
        ''' otherwise SFTP.
        ''' </summary>
        Public Sub FTPUpload(ByVal isFtp As Boolean)
            Dim ftps As SFTPclient = New SFTPclient(mFTPSettings)

            ' Normalises the remote path by dropping empty segments, e.g. "backup//site/" becomes
            ' "/backup/site"; a trailing slash is added again per upload.
            Dim folders() As String = Split(mFTPSettings.Directory, "/")
            Dim folder As String = ""
            For Each result As String In folders
                If Len(result) > 0 Then
                    folder = folder & "/" & result
                End If
            Next

            If isFtp Then
                For Each item As String In mBackupList
                    ftps.Upload(item, folder & "/", Protocol.Ftp)
                Next
            Else
                For Each item As String In mBackupList
                    ftps.Upload(item, folder & "/", Protocol.Sftp)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Runs the whole job: with mZip, archive the list to location\BackupyyyyMMdd.zip, encrypt
        ''' it to the same name plus ".cap" and make that file the only list entry; then upload the
        ''' list if FTP settings exist.
        ''' </summary>
        Public Sub ai(ByVal isFtp As Boolean, ByRef pbStatus As ProgressBar, Optional ByVal location As String = "", Optional ByVal Password As String = "")
            If mZip Then
                Dim zipfilename As String
                zipfilename = "Backup" + Now.ToString("yyyyMMdd") + ".zip"

                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Start zipping file ", "at " + DateTime.Now, logfile)
                End Using

                zip2(zipfilename, location, Password)
                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Finish zipping the file ", "at " + DateTime.Now, logfile)
                End Using

                Dim aes As EncryptionService = New EncryptionService()
                ' Key and IV are built by EncryptionService from a phrase fixed in this code;
                ' decrypting a .cap file needs the same derivation.
                Dim key As Byte() = aes.CreateKey("<ENCRYPTION_PASSPHRASE>")
                Dim iv As Byte() = aes.CreateIV("<ENCRYPTION_PASSPHRASE>")

                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Start encrypting the file ", "at " + DateTime.Now, logfile)
                End Using

                ' Reads the plain .zip and writes the .cap beside it, reporting progress to
                ' pbStatus; the .zip itself is left on disk.
                aes.EncryptOrDecryptFile(location + "\" + zipfilename, location + "\" + zipfilename + ".cap", key, iv, EncryptionService.CryptoAction.ActionEncrypt, pbStatus)


                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Finish encrypting the file ", "at " + DateTime.Now, logfile)
                End Using

                ' From here on FTPUpload sends only the encrypted archive, not the individual
                ' files.
                mBackupList.Clear()
                mBackupList.Add(location + "\" + zipfilename + ".cap")

            End If

            If Not mFTPSettings Is Nothing Then
                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Start uploading the file ", "at " + DateTime.Now, logfile)
                End Using

                FTPUpload(isFtp)

                Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                    LogService.Log("Finish uploading the file ", "at " + DateTime.Now, logfile)
                End Using

            End If

        End Sub

        ''' <summary>
        ''' Deletes the remote backup folder, built the same way as in FTPUpload but passed without
        ''' its leading slash: "/backup/site" becomes "backup/site". When Directory is empty or only
        ''' slashes, nothing is deleted.
        ''' </summary>
        Public Sub DeleteBackup(ByVal isFtp As Boolean)
            Dim ftps As SFTPclient = New SFTPclient(mFTPSettings)

            Dim folders() As String = Split(mFTPSettings.Directory, "/")
            Dim folder As String = ""
            For Each result As String In folders
                If Len(result) > 0 Then
                    folder = folder & "/" & result
                End If
            Next
            If Len(folder) > 0 Then
                    If (isFtp) Then
                        ftps.SFTPDelete(folder.Substring(1), Protocol.Ftp)
                    Else
                        ftps.SFTPDelete(folder.Substring(1), Protocol.Sftp)
                    End If
            End If
        End Sub

        ''' <summary>
        ''' Writes mBackupList into a new zip at folder\archiveName with System.IO.Compression and
        ''' returns how many files were added.
        ''' </summary>
        Public Function CreateArchive(ByVal folder As String, ByVal archiveName As String) As Int32
            Dim fileCount As Int32 = 0
            Dim path As String = System.IO.Path.GetFullPath(folder)
            Dim zipFileName As String = System.IO.Path.Combine(path, archiveName)
            Dim tempFolder As String = ""

            ' ZipArchiveMode.Create does not overwrite an existing archive, so a same-day archive
            ' is removed first.
            If (File.Exists(zipFileName)) Then
                File.Delete(zipFileName)
            End If
            ' Locked files are zipped from copies in a temp folder under the database DataPath;
            ' the folder is created here and removed once all entries are written.
            tempFolder = DatabaseSettings.GetDatabaseSetting().DataPath + "\temp\"
            If (Not System.IO.Directory.Exists(tempFolder)) Then
                System.IO.Directory.CreateDirectory(tempFolder)
            End If

            Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                LogService.Log("Start ZipArchive  ", "at " + DateTime.Now, logfile)
            End Using

            Using zip As ZipArchive = System.IO.Compression.ZipFile.Open(zipFileName, ZipArchiveMode.Create)
                For Each s As String In mBackupList
                    ' Substring test on the whole path, so any file inside a folder whose name
                    ' contains ".zip", "Convert9" and so on is skipped as well.
                    If (Not s.Contains(".zip")) And (Not s.Contains(".sdf")) And (Not s.Contains(".ldf")) And (Not s.Contains(".mdf")) And (Not s.Contains("Convert9")) And (Not s.Contains("Convert11")) Then
                        Try
                            Dim source As String = System.IO.Path.GetFullPath(s)
                            ' Keeps the archive from adding itself when it lies in one of the
                            ' listed folders.
                            If (source <> zipFileName) Then


                                ' Attributes on the copy are reset to Normal so a read-only source
                                ' does not leave a read-only copy that would block the next
                                ' overwrite or the recursive delete below.
                                If IsFileLocked(s) Then
                                    System.IO.File.Copy(s, tempFolder + System.IO.Path.GetFileName(s), True)
                                    File.SetAttributes(tempFolder + System.IO.Path.GetFileName(s), System.IO.FileAttributes.Normal)
                                    zip.CreateEntryFromFile(tempFolder + System.IO.Path.GetFileName(s), System.IO.Path.GetFileName(s))
                                Else
                                    ' Entry name is the path relative to the archive folder when
                                    ' the file lies under it, otherwise the bare file name; folder
                                    ' C:\Out and file C:\Out\sub\a.txt give "\sub\a.txt", since
                                    ' the cut is at path's own length.
                                    source = If(source.StartsWith(path.TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar), source.Substring(path.Length), System.IO.Path.GetFileName(s))
                                    Console.WriteLine("Adding " + source)
                                    zip.CreateEntryFromFile(s, source)
                                End If
                                ' Counts only files that were actually written as entries.
                                fileCount = fileCount + 1
                            End If
                        Catch ex As System.IO.IOException
                            MessageBox.Show("Failed to add " + s + " due to error : " & vbCrLf & "                            " & ex.Message & " \n Ignoring it!")
                            Console.WriteLine(System.IO.Path.GetFileName(s))
                            Console.WriteLine(System.IO.Path.GetDirectoryName(s))
                        End Try
                    End If
                Next
                System.IO.Directory.Delete(tempFolder, True)
            End Using
            Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                LogService.Log("Finish ZipArchive  ", "at " + DateTime.Now, logfile)
            End Using

            Return fileCount

        End Function

        ''' <summary>
        ''' Returns True when the file cannot be opened for exclusive read; any IOException counts,
        ''' including FileNotFoundException for a missing file.
        ''' </summary>
        Public Function IsFileLocked(ByVal filename As String) As Boolean
            Dim isLocked As Boolean = False
            Try
                Dim fs As FileStream = File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.None)
                fs.Close()
            Catch ex As System.IO.IOException
                isLocked = True
            End Try

            Return isLocked
        End Function

        ''' <summary>
        ''' True when the file's extension, dot included (e.g. ".log"), is in exceptions, or when
        ''' its directory name contains any entry starting with \ or /, e.g. "\Temp" matches
        ''' C:\Data\Temp\x.txt. Both tests are case-sensitive.
        ''' </summary>
        Private Function Excluded(ByVal [file] As String, ByVal exceptions As List(Of String)) As Boolean
            Dim LocalfileExcpetions As List(Of String) = exceptions.Where(Function(folder) (folder.StartsWith("\") OrElse folder.StartsWith("/"))).ToList()
            If (exceptions.Contains(System.IO.Path.GetExtension([file]))) Then
                Return True
            Else
                For Each item In LocalfileExcpetions
                    If (System.IO.Path.GetDirectoryName([file]).Contains(item)) Then
                        Return True
                    End If
                Next
                Return False
            End If
        End Function

        ''' <summary>
        ''' Logs around CreateArchive; the file count it returns is dropped.
        ''' </summary>
        Public Sub zip2(ByVal ZipName As String, Optional ByVal location As String = "", Optional ByVal Password As String = "")
            Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                LogService.Log("Start Creating Archive  ", "at " + DateTime.Now, logfile)
            End Using

            CreateArchive(location, ZipName)
            Using logfile As StreamWriter = File.AppendText(LogService.logFilename)
                LogService.Log("Finish Creating Archive ", "at " + DateTime.Now, logfile)
            End Using

        End Sub

        ''' <summary>
        ''' DotNetZip variant: uses the Password argument, or mZipPassword when that is empty, and
        ''' saves to location\ZipName.
        ''' </summary>
        Public Sub zip(ByVal ZipName As String, Optional ByVal location As String = "", Optional ByVal Password As String = "")
            Using archive As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile(ZipName)
            archive.UseZip64WhenSaving = CType(-1, Zip64Option)
            If Password = "" Then Password = mZipPassword
            If Password <> "" Then archive.Password = Password
            For Each item As String In mBackupList
                If (Not item.Contains(".zip")) And (Not item.Contains(".sdf")) And (Not item.Contains(".ldf")) And (Not item.Contains(".mdf")) And (Not item.Contains("Convert9")) And (Not item.Contains("Convert11")) Then
                    ' AddFile keeps each file's directory path in its entry name.
                    archive.AddFile(item)
                End If
            Next

            ' Any save failure produces the same message box, whatever its cause.
            Try
                archive.Save(location + "\" + ZipName)
            Catch ex As System.Exception
                MessageBox.Show("Onsite Directory is empty!")
            End Try
            End Using

        End Sub


        ''' <summary>
        ''' Copies one file into mLocalDirectory under the name after its last backslash, creating
        ''' the folder if needed and overwriting an older copy; a missing source is skipped without
        ''' notice, and other errors are shown in a message box.
        ''' </summary>
        Public Sub CopyFile(ByVal s As String)
            Try
                Dim filename As String = s.Substring(s.LastIndexOf("\") + 1)
                If Not System.IO.Directory.Exists(mLocalDirectory) Then
                    System.IO.Directory.CreateDirectory(mLocalDirectory)
                End If
                If System.IO.File.Exists(s) Then
                    System.IO.File.Copy(s, mLocalDirectory + "\" + filename, True)
                End If


            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Expands each non-blank entry of backupList as a folder, adding only its top-level files,
        ''' then drops files ending in .ldf, .mdf, .sdf or .zip. Entries must be directories,
        ''' because GetFiles throws for a file path.
        ''' </summary>
        Private Sub BuildFileList(ByVal backupList As List(Of String))

            ' When not zipping, uploads go to a per-day remote folder: "/site/" becomes
            ' "/site/Backup" plus yyyyMMdd. No separator is inserted, so Directory needs a
            ' trailing slash.
            If Not mZip Then
                If Not mFTPSettings Is Nothing Then
                    mFTPSettings.Directory = mFTPSettings.Directory + "Backup" + Now.ToString("yyyyMMdd")
                End If
            End If

            For Each dir As String In backupList
                If Trim(dir).Length > 0 Then
                    ' Folder entries are screened by substring; ~PVSW~.LOC is tested only here.
                    If ((Not dir.Contains(".zip")) And (Not dir.Contains(".sdf")) And (Not dir.Contains(".ldf")) And (Not dir.Contains(".mdf")) And (Not dir.Contains("Convert9")) And (Not dir.Contains("Convert11")) And (Not dir.Contains("~PVSW~.LOC"))) Then
                        mBackupList.AddRange(Directory.GetFiles(dir, "*.*", SearchOption.TopDirectoryOnly))
                    End If

                End If
            Next
            ' The second pass tests file endings, catching database and zip files inside folders
            ' that passed the test above; the SQL .bak added earlier is kept.
            Dim templist As New List(Of String)
            For Each item As String In mBackupList
                If (item.EndsWith(".ldf") Or item.EndsWith(".mdf") Or item.EndsWith(".sdf") Or item.EndsWith(".zip")) Then

                Else
                    templist.Add(item)
                End If
            Next
            mBackupList = templist
        End Sub


        ''' <summary>
        ''' Has the SQL Server in the database settings write a COPY_ONLY full backup to
        ''' c:\sqlbackup\ + DBName + yyyyMMdd + ".bak" and returns that path. BACKUP writes to the
        ''' server's own disk, while the folder is created on this machine.
        ''' </summary>
        Private Function SQLBackup() As String
            Dim backupFile As String = ""
            Dim backupUNCdirectory As String = ""
            Try
                Dim str As String() = DatabaseSettings.GetDatabaseSetting().Server.Split("\"c)
                Dim servername As String = str(0)

                backupUNCdirectory = "c:\sqlbackup"
                If (Not System.IO.Directory.Exists(backupUNCdirectory)) Then
                    System.IO.Directory.CreateDirectory(backupUNCdirectory)
                End If
                backupFile = backupUNCdirectory & "\" & DatabaseSettings.GetDatabaseSetting().DBName & Now.ToString("yyyyMMdd") & ".bak"

                ' Together with INIT, deleting the file makes a second run on the same day replace
                ' that day's backup instead of appending to it.
                If (File.Exists(backupFile)) Then
                    File.Delete(backupFile)
                End If


                Dim connectionString As String = "Data Source=" & DatabaseSettings.GetDatabaseSetting().Server & _
                                                                        ";User ID=" & DatabaseSettings.GetDatabaseSetting().UserName & _
                                                                        ";Password=" & DatabaseSettings.GetDatabaseSetting().Password & _
                                                                        ";Connection Timeout=10000" + _
                                                                        ";MultipleActiveResultSets=False"
                Dim connection As New SqlConnection(connectionString)
                Dim command As New SqlCommand()

                ' Timeout in seconds for the backup itself; the Connection Timeout in the string
                ' only limits opening the connection.
                command.CommandTimeout = 10000
                command.CommandType = CommandType.Text
                ' BACKUP DATABASE accepts variables for both the database name and the disk path,
                ' so both go in as parameters rather than being concatenated.
                command.CommandText = "BACKUP DATABASE @dbName TO DISK = @backupFile WITH COPY_ONLY, INIT;"
                command.Parameters.AddWithValue("@dbName", DatabaseSettings.GetDatabaseSetting().DBName)
                command.Parameters.AddWithValue("@backupFile", backupFile)

                command.Connection = connection
                ' Using disposes the connection and the command even when ExecuteNonQuery throws.
                Using connection
                    connection.Open()
                    Using command
                        command.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                ' Errors are shown to the user but not rethrown, so the constructor carries on and
                ' adds the returned path.
                MsgBox("SQL Backup Error: " & ex.ToString)
            End Try

            Return backupFile

        End Function
    End Class
End Namespace
