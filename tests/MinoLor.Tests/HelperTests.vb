Imports System.Drawing
Imports System.Globalization
Imports System.Threading

Public Class HelperTests

    <Fact>
    Public Sub EncryptionIsRepeatableAndReversible()
        ' The same text and key give the same output, while another key gives another output. The
        ' host must not appear in readable form.
        Dim encrypted = Encryption.EncryptString2("ftp://127.0.0.1/quararexwv.ini", "WwwVersionINI")
        Assert.Equal(encrypted, Encryption.EncryptString2("ftp://127.0.0.1/quararexwv.ini", "WwwVersionINI"))
        Assert.NotEqual(encrypted, Encryption.EncryptString2("ftp://127.0.0.1/quararexwv.ini", "0---"))
        Assert.DoesNotContain("127.0.0.1", encrypted)
        Assert.Equal("ftp://127.0.0.1/quararexwv.ini", Encryption.DecryptString2(encrypted, "WwwVersionINI"))
        ' An empty text encrypts to an empty string.
        Assert.Equal("", Encryption.EncryptString2("", "0---"))
        Using aes As New Security.Cryptography.AesManaged()
            ' The 4 bytes of "text" come back as 16 bytes, one 128-bit AES block.
            Assert.Equal(16, Encryption.Encrypt(aes, "text", {1, 2, 3}, System.Text.Encoding.ASCII.GetBytes("saltsalt")).Length)
        End Using
    End Sub

    <Fact>
    Public Sub ImagesAreMeasuredScaledAndRotated()
        Dim folder = NewFolder()
        Dim image = Path.Combine(folder, "image.png")
        Using bmp As New Bitmap(40, 20)
            bmp.Save(image, Imaging.ImageFormat.Png)
        End Using
        ' The file has a .jpg name but no image content, so IsImage has to judge by content, not
        ' by extension.
        File.WriteAllText(Path.Combine(folder, "text.jpg"), "no image")
        Dim operations As New ImageOperations()

        Assert.True(operations.IsImage(image))
        Assert.False(operations.IsImage(Path.Combine(folder, "text.jpg")))
        Assert.False(operations.IsImage(Path.Combine(folder, "missing.jpg")))
        Assert.Equal("Width: 40, Height: 20", operations.GetImageProperties(image).ToString())

        ' The "thumbs" folder does not exist yet, so CreateThumbnail creates it and saves
        ' thumbnail.jpg there at exactly 16×8 pixels.
        operations.CreateThumbnail(image, 16, 8, "thumbnail", Path.Combine(folder, "thumbs"))
        Dim thumbnail = operations.GetImageProperties(Path.Combine(folder, "thumbs", "thumbnail.jpg"))
        Assert.Equal("16x8", thumbnail.Width & "x" & thumbnail.Height)

        ' The image is rotated in place by a quarter turn, so the 40-wide image becomes 20 wide
        ' and the file stays readable.
        operations.RotateImage(image)
        Assert.Equal(20, operations.GetImageProperties(image).Width)
        Assert.True(operations.IsImage(image))
    End Sub

    <Fact>
    Public Sub TranslationFallsBackToTheGermanText()
        ' Translate goes by CurrentUICulture. The old value is restored in Finally so later tests
        ' on this thread are not affected.
        Dim culture = Thread.CurrentThread.CurrentUICulture
        Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            Assert.Equal("Current language is English", TranslationHelper.Translate("Aktuelle Sprache ist Deutsch"))
            ' A text with no translation comes back unchanged.
            Assert.Equal("German sentence without a translation", TranslationHelper.Translate("German sentence without a translation"))
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-DE")
            Assert.Equal("Aktuelle Sprache ist Deutsch", TranslationHelper.Translate("Aktuelle Sprache ist Deutsch"))
        Finally
            Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub ToolsFindSymbolsCutNullsAndWriteBinary()
        ' The result is the 1-based position of the last match, or 0 if there is none. In "a.b.c"
        ' the last "." is the fourth character, and in "aaa" the last "aa" starts at the second.
        Assert.Equal(4, LetztesSymbol("a.b.c", "."))
        Assert.Equal(2, LetztesSymbol("aaa", "aa"))
        Assert.Equal(0, LetztesSymbol("abc", "-"))
        ' Everything from the first null character on is cut off, so a leading null leaves an
        ' empty string.
        Assert.Equal("ab", RemNulls("ab" & vbNullChar & "cd"))
        Assert.Equal("", RemNulls(vbNullChar & "cd"))
        Assert.Equal("abc", RemNulls("abc"))
        ' Binary digits are written without leading zeros, and 0 gives "0".
        Assert.Equal("110", Dec2Bin(6))
        Assert.Equal("0", Dec2Bin(0))
    End Sub

    <Fact>
    Public Sub WindowsFunctionsAnswerForThisMachine()
        ' A backslash is added only when the folder does not already end with one.
        Assert.Equal("C:\quararex\test.jpg", AppendFileName("C:\quararex", "test.jpg"))
        Assert.Equal("C:\quararex\test.jpg", AppendFileName("C:\quararex\", "test.jpg"))
        Assert.Equal(Path.Combine(Environment.GetEnvironmentVariable("HOME"), "Downloads"), GetDownloadsPath())

        Dim name As String = "", fileSystem As String = "", serial, maxLength, flags As Integer
        GetVolumeInfo(Path.GetTempPath(), name, serial, maxLength, flags, fileSystem)
        Assert.NotEqual("", fileSystem)
        Dim rootSerial As Integer
        ' The serial of C:\ read through GetVolumeInfo must equal GetVolumeSerialNumber, and the
        ' first fixed drive is expected as a bare letter.
        GetVolumeInfo("C:\", name, rootSerial, maxLength, flags, fileSystem)
        Assert.Equal(rootSerial, GetVolumeSerialNumber())
        Assert.Equal("C", GetFirstFixedDrive())
    End Sub
End Class
