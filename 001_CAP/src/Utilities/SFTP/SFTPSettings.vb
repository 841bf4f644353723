Imports CAP.PresentationModel.Interfaces.Utilities

Namespace Utilities.SFTP
    ''' <summary>
    ''' The FTP or SFTP settings that Backup, Restore and SFTPclient take.
    ''' </summary>
    Public Class SFTPSettings
        Implements IFTPSettings

        Private mMessage As String

        Public Property Server As String Implements IFTPSettings.Server
        Public Property UserName As String Implements IFTPSettings.UserName
        Public Property Password As String Implements IFTPSettings.Password
        Public Property Port As Integer Implements IFTPSettings.Port
        Public Property Directory As String = "" Implements IFTPSettings.Directory
        Public Property CapVersion As String = "" Implements IFTPSettings.CapVersion
        Public Property isFTP As Boolean Implements IFTPSettings.isFTP
        Public Property Protocol As String Implements IFTPSettings.Protocol

        Public WriteOnly Property Message As String Implements IFTPSettings.Message
            Set(ByVal value As String)
                mMessage = value
            End Set
        End Property
    End Class
End Namespace
