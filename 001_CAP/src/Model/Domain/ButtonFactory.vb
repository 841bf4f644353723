Imports CAP.DomainModel
Imports CAP.DomainModel.Buttons

Namespace Model.Domain
    ''' <summary>
    ''' Copies the three background image paths from a ButtonBG and the font, caption and image path
    ''' from a ButtonCaption into flat properties on one object.
    ''' </summary>
    Public Class ButtonFactory
        Property BG As String

        Property HoverBG As String

        Property ClickBG As String

        Property FontProperties As Font

        Property Caption As String

        Property Image As String


        Public Sub New(ByVal Background As ButtonBG, ByVal ButtonCaption As ButtonCaption)
            ' A Nothing argument raises NullReferenceException, which the handler reports in a
            ' message box; properties assigned before the failure keep their values.
            Try
                BG = Background.BGImageLocation
                HoverBG = Background.BGHoverLoaction
                ClickBG = Background.BGClickLocation
                FontProperties = ButtonCaption.FontProperties
                Caption = ButtonCaption.Caption
                Image = ButtonCaption.ImageLocation
            Catch ex As Exception
                MsgBox("Error in ButtonFactory new" + ex.Message + vbCrLf + ButtonCaption.Caption)
            End Try
        End Sub

    End Class
    Public Class ButtonCaption

        Sub New(ByVal FontValue As Font, ByVal CaptionValue As String, ByVal ImageValue As String)
            Try
                FontProperties = FontValue
                Caption = CaptionValue
                ImageLocation = ImageValue
            Catch ex As Exception
                MsgBox("Error in ButtonCaption new" + ex.Message + vbCrLf + CaptionValue)
            End Try
        End Sub

        ''' <summary>
        ''' Leaves every property as Nothing.
        ''' </summary>
        Sub New()

        End Sub

        Property FontProperties As Font

        Property Caption As String

        ''' <summary>
        ''' Backing store for ImageLocation.
        ''' </summary>
        Private Property Image As String

        ''' <summary>
        ''' The setter keeps the path only if the file exists at that moment and otherwise stores
        ''' Nothing, so a missing path reads back as Nothing.
        ''' </summary>
        Property ImageLocation As String
            Get
                Return Image
            End Get
            Set(ByVal value As String)
                If IO.File.Exists(value) Then
                    Image = value
                Else
                    Image = Nothing
                End If

            End Set
        End Property


    End Class
End Namespace
