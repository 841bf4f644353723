' Stand-in for the WinSCP .NET assembly (which drives the Windows program WinSCP and is served by no
' registry here): the option types that CAP's SFTPclient and Restore set. Session.vb does the work.
Public Enum Protocol
    Sftp
    Ftp
End Enum

Public Enum TransferMode
    Binary
End Enum

Public Enum TransferResumeSupportState
    Off
End Enum

Public Class SessionOptions
    Public Property Protocol As Protocol
    Public Property HostName As String
    Public Property PortNumber As Integer
    Public Property UserName As String
    Public Property Password As String
    Public Property GiveUpSecurityAndAcceptAnySshHostKey As Boolean
    Public Property SshHostKeyFingerprint As String
End Class

Public Class TransferResumeSupport
    Public Property State As TransferResumeSupportState
End Class

Public Class TransferOptions
    Public Property TransferMode As TransferMode
    Public Property FilePermissions As Object
    Public Property PreserveTimestamp As Boolean
    Public ReadOnly Property ResumeSupport As New TransferResumeSupport
End Class
