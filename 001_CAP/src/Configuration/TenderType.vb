Namespace Configuration
    Public Class TenderType
    End Class
End Namespace
