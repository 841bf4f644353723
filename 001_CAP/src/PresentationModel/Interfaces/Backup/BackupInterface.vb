Namespace PresentationModel.Interfaces.Backup

    Public Interface IRestore

        Property RestorePath As String
        Property Password As String

    End Interface

    Public Enum UnzipResponse
        Success
    End Enum

End Namespace
