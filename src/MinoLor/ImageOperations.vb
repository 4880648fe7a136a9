Imports System.Drawing.Imaging

''' <summary>
''' Size of an image in pixels.
''' </summary>
Public Class ImageProperties
    Public Property Width As Integer
    Public Property Height As Integer

    Public Overrides Function ToString() As String
        Return $"Width: {Width}, Height: {Height}"
    End Function
End Class

''' <summary>
''' Reads, scales and rotates image files.
''' </summary>
Public Class ImageOperations

    ' Read through a stream, so that the path is taken as the file system takes it.
    Private Shared Function LoadImage(path As String) As Image
        Using stream = IO.File.OpenRead(path)
            Return New Bitmap(Image.FromStream(stream))
        End Using
    End Function

    Public Function IsImage(path As String) As Boolean
        Try
            Using LoadImage(path)
                Return True
            End Using
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    Public Function GetImageProperties(path As String) As ImageProperties
        Using img = LoadImage(path)
            Return New ImageProperties With {.Width = img.Width, .Height = img.Height}
        End Using
    End Function

    ''' <summary>
    ''' Saves a copy of the image scaled to width x height as JPEG file name.jpg in folder.
    ''' </summary>
    Public Sub CreateThumbnail(path As String, width As Integer, height As Integer, name As String, folder As String)
        IO.Directory.CreateDirectory(folder)
        Using img = LoadImage(path), thumbnail As New Bitmap(img, width, height)
            thumbnail.Save(IO.Path.Combine(folder, name & ".jpg"), ImageFormat.Jpeg)
        End Using
    End Sub

    ''' <summary>
    ''' Turns the image a quarter to the right and saves it in its own file and format.
    ''' </summary>
    Public Sub RotateImage(path As String)
        Dim format As ImageFormat
        Using stream = IO.File.OpenRead(path), original = Image.FromStream(stream)
            format = original.RawFormat
        End Using
        Using img = LoadImage(path)
            img.RotateFlip(RotateFlipType.Rotate90FlipNone)
            img.Save(path, format)
        End Using
    End Sub

End Class
