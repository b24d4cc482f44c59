''' <summary>
''' The instant-message monitor screen of the full client, here only its title picture, which
''' F025_歷史訊息 copies at Load; the image is a blank placeholder.
''' </summary>
Public Class G002_即時訊息監測
    Inherits Form
    Friend WithEvents picTitlePictue As New PictureBox With {.Image = New Bitmap(32, 32)}
End Class
