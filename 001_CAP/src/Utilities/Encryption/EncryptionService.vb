Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Utilities.Encryption
    ''' <summary>
    ''' AES file encryption with a key and IV derived from a passphrase.
    ''' </summary>
    Public Class EncryptionService
        Public Enum CryptoAction
            ActionEncrypt = 1
            ActionDecrypt = 2
        End Enum

        Public Function CreateKey(ByVal passphrase As String) As Byte()
            Using sha As SHA256 = SHA256.Create()
                Return sha.ComputeHash(Encoding.UTF8.GetBytes(passphrase))
            End Using
        End Function

        Public Function CreateIV(ByVal passphrase As String) As Byte()
            Using hash As MD5 = MD5.Create()
                Return hash.ComputeHash(Encoding.UTF8.GetBytes(passphrase))
            End Using
        End Function

        ''' <summary>
        ''' Encrypts or decrypts inFile into outFile in blocks, moving the progress bar to its end.
        ''' </summary>
        Public Sub EncryptOrDecryptFile(ByVal inFile As String, ByVal outFile As String, ByVal key As Byte(), ByVal iv As Byte(), ByVal direction As CryptoAction, ByRef pbStatus As ProgressBar)
            Using input As New FileStream(inFile, FileMode.Open, FileAccess.Read),
                  output As New FileStream(outFile, FileMode.Create, FileAccess.Write),
                  cipher As Aes = Aes.Create()
                Dim transform As ICryptoTransform = If(direction = CryptoAction.ActionEncrypt, cipher.CreateEncryptor(key, iv), cipher.CreateDecryptor(key, iv))
                Using crypto As New CryptoStream(output, transform, CryptoStreamMode.Write)
                    Dim buffer(4095) As Byte
                    Dim count As Integer = input.Read(buffer, 0, buffer.Length)
                    If pbStatus IsNot Nothing Then
                        pbStatus.Minimum = 0
                        pbStatus.Maximum = 100
                    End If
                    While count > 0
                        crypto.Write(buffer, 0, count)
                        If pbStatus IsNot Nothing Then pbStatus.Value = CInt(input.Position * 100 \ input.Length)
                        count = input.Read(buffer, 0, buffer.Length)
                    End While
                    If pbStatus IsNot Nothing Then pbStatus.Value = pbStatus.Maximum
                End Using
            End Using
        End Sub
    End Class
End Namespace
