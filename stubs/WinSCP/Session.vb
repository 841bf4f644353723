' Stand-in for the WinSCP .NET assembly's Session: it hands SFTP on to SSH.NET and FTP on to FluentFTP.
' A remote target ending in "/" is a folder, and the file keeps its name there; a local path may
' separate its folders with "\" as on Windows.
Imports System.IO
Imports System.Security.Cryptography
Imports FluentFTP
Imports Renci.SshNet

Public Class RemoteFileInfo
    Public Property Name As String
    Public Property IsDirectory As Boolean
End Class

Public Class RemoteDirectoryInfo
    Public Property Files As New List(Of RemoteFileInfo)
End Class

' An operation's failure is kept in its result, and Check throws it.
Public Class OperationResultBase
    Public Property Failure As Exception

    Public Sub Check()
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
    End Sub
End Class

Public Class TransferOperationResult
    Inherits OperationResultBase
End Class

Public Class RemovalOperationResult
    Inherits OperationResultBase
End Class

Public Class Session
    Implements IDisposable

    Private mSftp As SftpClient
    Private mFtp As FtpClient

    Public Sub Open(ByVal options As SessionOptions)
        If options.Protocol = Protocol.Ftp Then
            mFtp = New FtpClient(options.HostName, options.UserName, options.Password, options.PortNumber)
            mFtp.Connect()
        Else
            mSftp = New SftpClient(options.HostName, options.PortNumber, options.UserName, options.Password)
            AddHandler mSftp.HostKeyReceived,
                Sub(sender, e) e.CanTrust = options.GiveUpSecurityAndAcceptAnySshHostKey OrElse
                    FingerprintMatches(options.SshHostKeyFingerprint, e.HostKey)
            mSftp.Connect()
        End If
    End Sub

    ' WinSCP writes a fingerprint as "type bits hash"; the hash is SHA-256 in Base64 or MD5 in hex pairs.
    Private Shared Function FingerprintMatches(ByVal fingerprint As String, ByVal hostKey As Byte()) As Boolean
        If String.IsNullOrEmpty(fingerprint) Then Return False
        Dim given As String = fingerprint.Trim().Split(" "c).Last().TrimEnd("="c)
        Dim sha As String = Convert.ToBase64String(SHA256.Create().ComputeHash(hostKey)).TrimEnd("="c)
        Dim md5Hex As String = BitConverter.ToString(MD5.Create().ComputeHash(hostKey)).Replace("-", ":")
        Return given = sha OrElse String.Equals(given, md5Hex, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function ListDirectory(ByVal path As String) As RemoteDirectoryInfo
        Dim result As New RemoteDirectoryInfo
        If mFtp IsNot Nothing Then
            For Each item As FtpListItem In mFtp.GetListing(path)
                result.Files.Add(New RemoteFileInfo With {.Name = item.Name, .IsDirectory = item.Type = FtpObjectType.Directory})
            Next
        Else
            For Each item In mSftp.ListDirectory(path)
                result.Files.Add(New RemoteFileInfo With {.Name = item.Name, .IsDirectory = item.IsDirectory})
            Next
        End If
        Return result
    End Function

    Public Function PutFiles(ByVal localPath As String, ByVal remotePath As String, ByVal remove As Boolean, ByVal options As TransferOptions) As TransferOperationResult
        Dim result As New TransferOperationResult
        If remotePath.EndsWith("/") Then remotePath &= localPath.Substring(localPath.LastIndexOfAny({"\"c, "/"c}) + 1)
        Try
            If mFtp IsNot Nothing Then
                If mFtp.UploadFile(localPath, remotePath, FtpRemoteExists.Overwrite) <> FtpStatus.Success Then
                    Throw New IOException("Upload of " & localPath & " failed")
                End If
            Else
                Using stream As FileStream = File.OpenRead(localPath)
                    mSftp.UploadFile(stream, remotePath, True)
                End Using
            End If
            If remove Then File.Delete(localPath)
        Catch ex As Exception
            result.Failure = ex
        End Try
        Return result
    End Function

    Public Function GetFiles(ByVal remotePath As String, ByVal localPath As String, ByVal remove As Boolean, ByVal options As TransferOptions) As TransferOperationResult
        Dim result As New TransferOperationResult
        Try
            If IsRemoteDirectory(remotePath) Then
                GetDirectory(remotePath, localPath)
            Else
                If Directory.Exists(localPath) Then localPath = Path.Combine(localPath, remotePath.Substring(remotePath.LastIndexOf("/") + 1))
                GetFile(remotePath, localPath)
            End If
            If remove Then RemoveFiles(remotePath).Check()
        Catch ex As Exception
            result.Failure = ex
        End Try
        Return result
    End Function

    Public Function RemoveFiles(ByVal path As String) As RemovalOperationResult
        Dim result As New RemovalOperationResult
        Try
            If mFtp IsNot Nothing Then
                mFtp.DeleteFile(path)
            Else
                mSftp.DeleteFile(path)
            End If
        Catch ex As Exception
            result.Failure = ex
        End Try
        Return result
    End Function

    Private Function IsRemoteDirectory(ByVal path As String) As Boolean
        If mFtp IsNot Nothing Then Return mFtp.DirectoryExists(path)
        Return mSftp.Exists(path) AndAlso mSftp.Get(path).IsDirectory
    End Function

    Private Sub GetDirectory(ByVal remotePath As String, ByVal localPath As String)
        Directory.CreateDirectory(localPath)
        For Each item As RemoteFileInfo In ListDirectory(remotePath).Files
            If item.Name = "." OrElse item.Name = ".." Then Continue For
            Dim remoteItem As String = remotePath.TrimEnd("/"c) & "/" & item.Name
            If item.IsDirectory Then
                GetDirectory(remoteItem, Path.Combine(localPath, item.Name))
            Else
                GetFile(remoteItem, Path.Combine(localPath, item.Name))
            End If
        Next
    End Sub

    Private Sub GetFile(ByVal remotePath As String, ByVal localPath As String)
        If mFtp IsNot Nothing Then
            If mFtp.DownloadFile(localPath, remotePath, FtpLocalExists.Overwrite) <> FtpStatus.Success Then
                Throw New IOException("Download of " & remotePath & " failed")
            End If
        Else
            Using stream As FileStream = File.Create(localPath)
                mSftp.DownloadFile(remotePath, stream)
            End Using
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mFtp IsNot Nothing Then mFtp.Dispose()
        If mSftp IsNot Nothing Then mSftp.Dispose()
    End Sub
End Class
