' CAP's example: backs up a folder with Backup and ai.
'   mono BackupExample.exe <folder> <location> <host> <port> <user> <password> <remote directory>
' writes Backup<yyyyMMdd>.zip and its encrypted Backup<yyyyMMdd>.zip.cap into <location> (which holds
' <folder>) and uploads the .cap over SFTP into the remote directory: ai uploads with the settings
' that Backup is given.
Imports System.IO
Imports CAP.Model.Domain
Imports CAP.Utilities.SFTP

Module Program
    Sub Main(ByVal args As String())
        If args.Length <> 7 Then
            Console.Error.WriteLine("usage: BackupExample.exe <folder> <location> <host> <port> <user> <password> <remote directory>")
            Environment.Exit(2)
        End If
        Dim folders As New List(Of String) From {args(0)}
        Dim settings As New SFTPSettings With {.Server = args(2), .Port = CInt(args(3)), .UserName = args(4), .Password = args(5), .Directory = args(6)}
        Dim backup As New Backup(True, settings, folders, args(1), "")
        backup.ai(False, Nothing, args(1))
        Console.WriteLine("Wrote " & Path.Combine(args(1), "Backup" & Now.ToString("yyyyMMdd") & ".zip.cap"))
    End Sub
End Module
