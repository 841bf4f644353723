Imports System.IO
Imports System.Net
Imports WinSCP
Imports CAP.PresentationModel.Interfaces.Utilities
Namespace Utilities.SFTP
Public Class SFTPclient
    ''' <summary>
    ''' Records the directory last resolved by GetDirectory, either CurrentDirectory or the explicit
    ''' path it was given.
    ''' </summary>
    Private _lastDirectory As String = ""
    Private _hostname As String
    Private _username As String
    Private _password As String
    ''' <summary>
    ''' Starts at the root; the CurrentDirectory getter adds a trailing slash when one is absent, so
    ''' bare file names can be appended directly.
    ''' </summary>
    Private _currentDirectory As String = "/"
    ''' <summary>
    ''' Kept as text; the WinSCP methods assign it to the numeric PortNumber through implicit
    ''' conversion, so a non-numeric value fails inside their Try blocks.
    ''' </summary>
    Private _port As String
    ''' <summary>
    ''' When empty, SSH-based sessions accept any host key instead of matching against this
    ''' fingerprint.
    ''' </summary>
    Private _sshHostKeyFingerprint As String
    Private _sessionOptions As WinSCP.SessionOptions
    Public Sub New()

    End Sub
    Public Sub New(ByVal Hostname As String)
        _hostname = Hostname
    End Sub
    Public Sub New(ByVal Hostname As String, ByVal Username As String, ByVal Password As String, ByVal Port As String, ByVal SshKey As String)
        _hostname = Hostname
        _username = Username
        _password = Password
        _port = Port
        _sshHostKeyFingerprint = SshKey
    End Sub
    ''' <summary>
    ''' Takes server, credentials, port and directory from the settings object but sets no host key
    ''' fingerprint, so SSH sessions from this instance accept any key unless SshHostKeyFingerprint
    ''' is assigned afterwards. The directory goes straight into the field, so the CurrentDirectory
    ''' setter's leading-slash check is not applied.
    ''' </summary>
    Public Sub New(ByRef lFTPSettings As IFTPSettings)
        With lFTPSettings
            _hostname = .Server
            _username = .UserName
            _password = .Password
            _port = .Port
            _currentDirectory = .Directory

        End With
    End Sub
    'Use the sFTP technology from winSCP to implement upload. Delete directory works on sFTP
    Public Function SFtpListStringDirectory(ByVal dirpath As String, Optional ByVal protocol As Protocol = WinSCP.Protocol.Sftp) As List(Of String)
        ' Assigning the function name starts the result empty, so a failure anywhere in the Try
        ' returns the names collected before it, possibly none, instead of throwing.
        SFtpListStringDirectory = New List(Of String)
        Dim sessions As WinSCP.SessionOptions
        Dim directory As RemoteDirectoryInfo

        Try
            sessions = New WinSCP.SessionOptions
            With sessions
                .Protocol = protocol
                .HostName = Hostname
                .PortNumber = Port
                .UserName = Username
                .Password = Password

                ' SSH host key options apply only to SSH-based protocols, so plain FTP skips them;
                ' with no stored fingerprint the session accepts any key, otherwise the server key
                ' must match.
                If protocol <> WinSCP.Protocol.Ftp Then
                    If String.IsNullOrEmpty(SshHostKeyFingerprint) Then
                        .GiveUpSecurityAndAcceptAnySshHostKey = True
                    Else
                        .SshHostKeyFingerprint = SshHostKeyFingerprint
                    End If
                End If
            End With
            Using session As New Session
                ' Connect
                session.Open(sessions)

                ' Lists the given path on the server exactly as passed; CurrentDirectory is not
                ' prefixed.
                directory = session.ListDirectory(dirpath)
                For Each item As RemoteFileInfo In directory.Files
                    ' Drops the "." and ".." entries; subdirectory names are kept alongside file
                    ' names.
                    If String.Compare(item.Name, ".") <> 0 And String.Compare(item.Name, "..") <> 0 Then SFtpListStringDirectory.Add(item.Name)
                Next
            End Using

        Catch ex As Exception
            ' Errors are shown in a message box and appended to the log file; the caller only sees
            ' the possibly empty list.
            MsgBox(ex.Message)

            Using writer As System.IO.StreamWriter = System.IO.File.AppendText(Log.LogService.logFilename)
                Log.LogService.Log("FTP or SFTP authentication failed in list directory!", "at " & DateTime.Now, writer)
            End Using
        End Try
    End Function
    ''' <summary>
    ''' Returns True after a checked transfer and False on any failure, including a missing local
    ''' file; the error is shown and logged, and no exception reaches the caller.
    ''' </summary>
    Public Function Upload(ByVal localFilename As String, Optional ByVal targetFilename As String = "", Optional ByVal protocol As Protocol = WinSCP.Protocol.Sftp) As Boolean
        Try
            ' Thrown into this method's own Catch, so a missing file is reported by message box
            ' and logged under the same authentication message as connection errors.
            If IO.File.Exists(localFilename) = False Then
                Throw New ApplicationException("File " & localFilename & " not found")
            End If
            Dim sessions As New WinSCP.SessionOptions
            With sessions
                .Protocol = protocol
                .HostName = Hostname
                .PortNumber = Port
                .UserName = Username
                .Password = Password
                If protocol <> WinSCP.Protocol.Ftp Then
                    If String.IsNullOrEmpty(SshHostKeyFingerprint) Then
                        .GiveUpSecurityAndAcceptAnySshHostKey = True
                    Else
                        .SshHostKeyFingerprint = SshHostKeyFingerprint
                    End If
                End If
            End With
            Using session As New WinSCP.Session
                ' Connect
                session.Open(sessions)
                Dim transferOptions As New WinSCP.TransferOptions
                With transferOptions
                    ' Binary mode keeps bytes unchanged; permissions are not set, timestamps are
                    ' not carried over and resume support is off, so each upload is one plain
                    ' transfer.
                    .TransferMode = WinSCP.TransferMode.Binary
                    .FilePermissions = Nothing
                    .PreserveTimestamp = False
                    .ResumeSupport.State = WinSCP.TransferResumeSupportState.Off
                End With

                ' Upload files
                Dim transferResult As TransferOperationResult
                ' The third argument False keeps the local file after upload; Check turns any
                ' failed file in the result into an exception handled below.
                transferResult = session.PutFiles(localFilename, targetFilename, False, transferOptions)
                ' Throw on any error
                transferResult.Check()

            End Using
        Catch ex As Exception
            MsgBox(ex.Message)

            Using writer As System.IO.StreamWriter = System.IO.File.AppendText(Log.LogService.logFilename)
                Log.LogService.Log("FTP or SFTP authentication failed!", "at " & DateTime.Now, writer)
            End Using
            Return False
        End Try
        Return True
    End Function
    Public Function Download(ByVal [file] As FTPfileInfo, ByVal localFilename As String, Optional ByVal PermitOverwrite As Boolean = False) As Boolean
        ' Downloads by the remote file's full name through the FtpWebRequest overload below,
        ' wrapping the local path in a FileInfo.
        Return Download([file].FullName, New FileInfo(localFilename), PermitOverwrite)
    End Function
    Public Function Download(ByVal [file] As FTPfileInfo, ByVal localFI As FileInfo, Optional ByVal PermitOverwrite As Boolean = False) As Boolean
        Return Download([file].FullName, localFI, PermitOverwrite)
    End Function
    ''' <summary>
    ''' Unlike the WinSCP methods, this overload catches nothing: a bad argument, a failed request
    ''' or a failed copy throws to the caller, and it returns True whenever it finishes.
    ''' </summary>
    Public Function Download(ByVal sourceFilename As String, ByVal targetFI As FileInfo, Optional ByVal PermitOverwrite As Boolean = False) As Boolean
        ' Checked before any network call so an existing file is not truncated unless overwriting
        ' was allowed.
        If targetFI.Exists = True And PermitOverwrite = False Then
            Throw New ApplicationException("Target file already exists")
        End If
        If sourceFilename.Trim = "" Then
            Throw New ApplicationException("File not specified")
        End If
        Dim path As String

        ' A name containing a slash is treated as a path and given a leading slash if needed; a
        ' bare name goes under CurrentDirectory. Example: "a.txt" with directory "/out" gives
        ' "/out/a.txt"; "out/a.txt" also gives "/out/a.txt".
        If sourceFilename.Contains("/") Then
            path = AdjustDir(sourceFilename)
        Else
            path = CurrentDirectory & sourceFilename
        End If
        Dim URI As String = Hostname & path
        Dim ftp As FtpWebRequest = GetRequest(URI)
        ftp.Method = WebRequestMethods.Ftp.DownloadFile
        ftp.UseBinary = True

        Using response As FtpWebResponse = ftp.GetResponse

            Using reader As Stream = response.GetResponseStream

                ' Create makes or truncates the local file, which is why the overwrite check runs
                ' first.
                Using fs As FileStream = targetFI.Create()
                    Try
                        Dim buffer As Byte() = New Byte(2047) {}
                        Dim readCount As Integer
                        ' Copies in 2048-byte blocks until Read returns 0; the final pass writes
                        ' zero bytes.
                        Do
                            readCount = reader.Read(buffer, 0, buffer.Length)
                            fs.Write(buffer, 0, readCount)
                        Loop While readCount <> 0
                        reader.Close()
                        fs.Flush()
                        fs.Close()
                    Catch ex As Exception
                        fs.Close()
                        ' On a copy error the partial local file is removed before the exception
                        ' is passed on, so no truncated download is left behind.
                        targetFI.Delete()
                        Throw
                    End Try
                End Using

                reader.Close()
            End Using

            response.Close()
        End Using

        Return True


    End Function
    ''' <summary>
    ''' Same session setup as Upload, but fetches sourceFilename into targetPath; returns False
    ''' after showing and logging any error.
    ''' </summary>
    Public Function Download(ByVal sourceFilename As String, ByVal targetPath As String, Optional ByVal protocol As Protocol = WinSCP.Protocol.Sftp) As Boolean
        Try

            Dim sessions As New WinSCP.SessionOptions
            With sessions
                .Protocol = protocol
                .HostName = Hostname
                .PortNumber = Port
                .UserName = Username
                .Password = Password
                If protocol <> WinSCP.Protocol.Ftp Then
                    If String.IsNullOrEmpty(SshHostKeyFingerprint) Then
                        .GiveUpSecurityAndAcceptAnySshHostKey = True
                    Else
                        .SshHostKeyFingerprint = SshHostKeyFingerprint
                    End If
                End If
            End With
            Using session As New WinSCP.Session
                ' Connect
                session.Open(sessions)
                Dim transferOptions As New WinSCP.TransferOptions
                transferOptions.TransferMode = WinSCP.TransferMode.Binary
                ' Download files
                Dim transferResult As TransferOperationResult
                ' False leaves the remote file in place after the download.
                transferResult = session.GetFiles(sourceFilename, targetPath, False, transferOptions)
                ' Throw on any error
                transferResult.Check()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
            Using writer As System.IO.StreamWriter = System.IO.File.AppendText(Log.LogService.logFilename)
                Log.LogService.Log("FTP or SFTP authentication failed!", "at " & DateTime.Now, writer)
            End Using
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Trims a remote folder: keeps the 30 files whose names sort last and deletes the rest one at
    ''' a time, together with any local copy of the same name. On any error it writes the exception
    ''' to the console and returns False; deletions already made stay done.
    ''' </summary>
    Public Function SFTPDelete(ByVal remotePath As String, Optional ByVal protocol As Protocol = WinSCP.Protocol.Sftp) As Boolean
        Try
            Dim sessions As New WinSCP.SessionOptions
            With sessions
                .Protocol = protocol
                .HostName = Hostname
                .PortNumber = Port
                .UserName = Username
                .Password = Password
                If protocol <> WinSCP.Protocol.Ftp Then
                    If String.IsNullOrEmpty(SshHostKeyFingerprint) Then
                        .GiveUpSecurityAndAcceptAnySshHostKey = True
                    Else
                        .SshHostKeyFingerprint = SshHostKeyFingerprint
                    End If
                End If
            End With
            Using session As New WinSCP.Session
                ' Connect
                session.Open(sessions)
                Dim directory As RemoteDirectoryInfo
                ' Remote paths are built with a leading slash, so remotePath is expected without
                ' one, e.g. "backups" becomes "/backups".
                directory = session.ListDirectory("/" & remotePath)
                For Each item As RemoteFileInfo In directory.Files
                    Console.WriteLine(item.Name)
                Next
                ' Directories, including the parent entry, are excluded; sorting by name treats
                ' the first entry as the oldest, which holds only when file names sort in date
                ' order.
                Dim files = session.ListDirectory("/" & remotePath).Files.Where(Function([file]) Not [file].IsDirectory).OrderBy(Function([file]) [file].Name)
                ' Example: with 33 files the loop runs three times, removing the three lowest
                ' names and leaving 30.
                While files.Count > 30
                    Dim oldestfile As RemoteFileInfo = files.ElementAtOrDefault(0)
                    ' Check throws if the server refused the removal, ending the loop through the
                    ' Catch.
                    session.RemoveFiles("/" & remotePath & "/" & oldestfile.Name).Check()
                    ' Backup settings are reloaded on each pass to find the on-site folder holding
                    ' local copies.
                    Dim config As Configuration.BackupSettings = Configuration.BackupSettings.Load()
                    Dim onsiteFilename As String = config.OnSiteDirectory & "\" & oldestfile.Name
                    If IO.File.Exists(onsiteFilename) Then
                        IO.File.Delete(onsiteFilename)
                    End If
                    ' The listing is fetched again after each deletion so the count reflects the
                    ' server's current contents.
                    files = session.ListDirectory("/" & remotePath).Files.Where(Function([file]) Not [file].IsDirectory).OrderBy(Function([file]) [file].Name)
                End While


            End Using
        Catch e As Exception
            Console.WriteLine("Error: {0}", e)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Builds a request for a full ftp URI with the class credentials; KeepAlive off closes the
    ''' control connection after each request.
    ''' </summary>
    Private Function GetRequest(ByVal URI As String) As FtpWebRequest
        ' create request
        Dim result As FtpWebRequest = DirectCast(FtpWebRequest.Create(URI), FtpWebRequest)
        ' Set the login details
        result.Credentials = GetCredentials()
        '' Do not keep alive (stateless mode)
        result.KeepAlive = False
        Return result
    End Function

    Private Function GetCredentials() As ICredentials
        ' Username falls back to "anonymous" when none is stored.
        Return New NetworkCredential(Username, Password)
    End Function
    ''' <summary>
    ''' Same rule as the path step in Download: names containing a slash become absolute, bare names
    ''' go under CurrentDirectory.
    ''' </summary>
    Private Function GetFullPath(ByVal [file] As String) As String
        If file.Contains("/") Then
            Return AdjustDir(file)
        Else
            Return CurrentDirectory & file
        End If

    End Function
    Private Function AdjustDir(ByVal path As String) As String
        Return CStr(IIf((path.StartsWith("/")), "", "/")) & path
    End Function
    ''' <summary>
    ''' With no argument it resolves CurrentDirectory; otherwise the given directory must already
    ''' begin with a slash. Either way the result is prefixed with Hostname and recorded in
    ''' _lastDirectory.
    ''' </summary>
    Private Function GetDirectory(Optional ByVal directory As String = "") As String

        If directory = "" Then
            '/ Refresh the directory
            GetDirectory = Hostname & CurrentDirectory
            _lastDirectory = CurrentDirectory
        Else
            If directory.StartsWith("/") = False Then
                Throw New ApplicationException("Directory should start with /")
            End If
            GetDirectory = Hostname & directory
            _lastDirectory = directory
        End If
    End Function
    ''' <summary>
    ''' Executes the request and reads the whole response body as one string.
    ''' </summary>
    Private Function GetStringResponse(ByVal ftp As FtpWebRequest) As String
        Dim result As String = ""
        Using response As FtpWebResponse = ftp.GetResponse
            Using datastream As Stream = response.GetResponseStream

                Using sr As New StreamReader(datastream)
                    result = sr.ReadToEnd()
                    sr.Close()
                End Using

                datastream.Close()
            End Using

            response.Close()
        End Using
        Return result
    End Function
    ''' <summary>
    ''' Executes the request and reads the response body line by line into a list, one entry per
    ''' line.
    ''' </summary>
    Private Function GetListStringResponse(ByVal ftp As FtpWebRequest) As List(Of String)
        Dim result As List(Of String) = New List(Of String)
        Using response As FtpWebResponse = ftp.GetResponse
            Using datastream As Stream = response.GetResponseStream

                Using sr As New StreamReader(datastream)
                    While sr.EndOfStream = False
                        result.Add(sr.ReadLine)
                    End While
                    sr.Close()
                End Using

                datastream.Close()
            End Using

            response.Close()
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns the response's ContentLength, which for a file size request carries the size
    ''' reported by the server.
    ''' </summary>
    Private Function GetSize(ByVal ftp As FtpWebRequest) As Long
        Dim size As Long
        Using response As FtpWebResponse = ftp.GetResponse

            size = response.ContentLength
            response.Close()
        End Using
        Return size
    End Function

    Public Property Hostname() As String
        Get
            Return _hostname
        End Get
        Set(ByVal Value As String)
            _hostname = Value
        End Set
    End Property
    Public Property Username() As String
        Get
            ' In VB a Nothing string compares equal to "", so both an unset and an empty user name
            ' yield "anonymous".
            Return CStr(IIf(_username = "", "anonymous", _username))
        End Get
        Set(ByVal Value As String)
            _username = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return _password
        End Get
        Set(ByVal Value As String)
            _password = Value
        End Set
    End Property
    Public Property CurrentDirectory() As String
        Get
            ' The result always ends in "/": "/out" reads back as "/out/", and "/" stays "/".
            Return _currentDirectory & CStr(IIf(_currentDirectory.EndsWith("/"), "", "/"))
        End Get
        Set(ByVal Value As String)
            ' The setter enforces an absolute path; the settings constructor writes the field
            ' directly and so bypasses this check.
            If Value.StartsWith("/") = False Then
                Throw New ApplicationException("Directory should start with /")
            End If
            _currentDirectory = Value
        End Set
    End Property
    Public Property Port() As String
        Get
            Return _port
        End Get
        Set(ByVal Value As String)
            _port = Value
        End Set
    End Property
    Public Property SshHostKeyFingerprint() As String
        Get
            Return _sshHostKeyFingerprint
        End Get
        Set(ByVal Value As String)
            _sshHostKeyFingerprint = Value
        End Set
    End Property
    Public Property SessionOptions() As WinSCP.SessionOptions
        Get
            Return _sessionOptions
        End Get
        Set(ByVal Value As WinSCP.SessionOptions)
            _sessionOptions = Value
        End Set
    End Property

End Class
End Namespace
