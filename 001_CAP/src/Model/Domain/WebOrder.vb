Namespace Model.Domain
    Public Class WebOrder
    End Class

    Public Class HK
    End Class
End Namespace
