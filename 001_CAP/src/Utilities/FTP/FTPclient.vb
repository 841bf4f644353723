Imports System.IO
Imports System.Net
Imports CAP.PresentationModel.Interfaces.Utilities

Namespace Utilities.FTP
    ''' <summary>
    ''' FTP over FtpWebRequest. ListDirectory gives each entry as its path from the root, which is
    ''' what Download takes.
    ''' </summary>
    Public Class FTPclient
        Private mFTPSettings As IFTPSettings

        Public Sub New(ByVal pIFTPSettings As IFTPSettings)
            mFTPSettings = pIFTPSettings
        End Sub

        Public Function ListDirectory(ByVal path As String) As List(Of String)
            Dim ftp As FtpWebRequest = GetRequest(path)
            ftp.Method = WebRequestMethods.Ftp.ListDirectory
            Dim prefix As String = path.Trim("/"c)
            If prefix.Length > 0 Then prefix &= "/"
            Dim result As New List(Of String)
            Using response As WebResponse = ftp.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                While Not reader.EndOfStream
                    Dim name As String = reader.ReadLine()
                    If name.Length > 0 Then result.Add(prefix & name.Substring(name.LastIndexOf("/") + 1))
                End While
            End Using
            Return result
        End Function

        Public Function Download(ByVal sourceFilename As String, ByVal localFilename As String, Optional ByVal PermitOverwrite As Boolean = False) As Boolean
            If File.Exists(localFilename) And PermitOverwrite = False Then
                Throw New ApplicationException("Target file already exists")
            End If
            Dim ftp As FtpWebRequest = GetRequest(sourceFilename)
            ftp.Method = WebRequestMethods.Ftp.DownloadFile
            ftp.UseBinary = True
            Directory.CreateDirectory(Path.GetDirectoryName(localFilename))
            Using response As WebResponse = ftp.GetResponse(), reader As Stream = response.GetResponseStream(), fs As FileStream = File.Create(localFilename)
                reader.CopyTo(fs)
            End Using
            Return True
        End Function

        Private Function GetRequest(ByVal path As String) As FtpWebRequest
            Dim result As FtpWebRequest = DirectCast(WebRequest.Create("ftp://" & mFTPSettings.Server & ":" & mFTPSettings.Port & "/" & path.TrimStart("/"c)), FtpWebRequest)
            result.Credentials = New NetworkCredential(mFTPSettings.UserName, mFTPSettings.Password)
            result.KeepAlive = False
            Return result
        End Function
    End Class

    Public Class FTPfileInfo
        Public Property FullName As String
    End Class
End Namespace
