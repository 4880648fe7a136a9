' A test form whose buttons each run one helper in isolation: one shows the results of
' TranslationHelper.Translate for two fixed texts, and the others call ImageOperations to make a
' thumbnail, rotate an image or print image properties for hard-coded local files. Each handler
' builds its own ImageOperations, and no state is kept between clicks.
Imports MinoLor

Public Class FormTest

    Private Sub FormTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub FormLicenceKey1_Load(ByVal sender As System.Object, ByVal e As EventArgs)

    End Sub

    Private Sub ButtonTestTranslation_Click(sender As Object, e As EventArgs) Handles ButtonTestTranslation.Click
        MessageBox.Show(TranslationHelper.Translate("Aktuelle Sprache ist Deutsch"), Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        MessageBox.Show(TranslationHelper.Translate("German sentence without a translation"), Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pathToImage As String = "C:\quararex\test\image.jpg"
        Dim _thumbnailNewWidth As Integer = 120
        Dim _thumbnailNewHeight As Integer = 120
        Dim pathForSavingThumbnail As String = "C:\quararex\test\thumbs"

        Dim imageOperations As New ImageOperations()
        Dim imageProperty As ImageProperties
        ' A file that is not an image gets 32x32 placeholder properties, so its aspect ratio comes
        ' out as 1 and the thumbnail is square.
        If imageOperations.IsImage(pathToImage) Then
            imageProperty = imageOperations.GetImageProperties(pathToImage)
        Else
            imageProperty = New ImageProperties
            imageProperty.Width = 32
            imageProperty.Height = 32
        End If
        ' Division is done in Double so the ratio keeps its fraction; for example, a 640x480 image
        ' gives 1.333….
        Dim aspectRatio As Double = imageProperty.Width / imageProperty.Height
        _thumbnailNewWidth = 64
        ' The width is fixed at 64 and the height follows the ratio: 64 / 1.333… = 48, so a
        ' 640x480 source yields a 64x48 thumbnail.
        _thumbnailNewHeight = CInt(_thumbnailNewWidth / aspectRatio)
        imageOperations.CreateThumbnail(pathToImage, _thumbnailNewWidth, _thumbnailNewHeight, "thumbnail", pathForSavingThumbnail)


    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim pathToImage As String = "C:\quararex\test\image.jpg"
        Dim imageOperations As New ImageOperations()
        imageOperations.RotateImage(pathToImage)

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim pathImage As String = "C:\quararex_\Backend\HyperlinkBase\Work\1959\034_non_working - Copia.jpg"
        Dim imageOperations As New ImageOperations()

        Console.WriteLine(imageOperations.GetImageProperties(pathImage).ToString)
    End Sub
End Class
