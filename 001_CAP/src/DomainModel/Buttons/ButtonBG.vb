Namespace DomainModel.Buttons
    Public Class ButtonBG
        Property BGImageLocation As String

        Property BGHoverLoaction As String

        Property BGClickLocation As String
    End Class
End Namespace
