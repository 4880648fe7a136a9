' Event data for a download that carries a file name and two Long values, which handlers can only
' read.
Imports System.Windows.Forms
Public Class FTPClientDownloadEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' These fields are Friend, so only code in the same assembly can set them; until it does, they
    ''' stay Nothing or zero.
    ''' </summary>
    Friend _fileName As String
    Public ReadOnly Property FileName() As String
        Get
            Return Me._fileName
        End Get
    End Property

    Friend _dimension As Long
    Public ReadOnly Property Dimension() As Long
        Get
            Return Me._dimension
        End Get
    End Property

    Friend _bytesDownloaded As Long
    Public ReadOnly Property BytesDownloaded() As Long
        Get
            Return Me._bytesDownloaded
        End Get
    End Property
End Class
