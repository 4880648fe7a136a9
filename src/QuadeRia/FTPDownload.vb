Imports System.ComponentModel
Imports MinoLor.FtpClient


Public Class FTPDownload
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    <Category("Quararex"), _
Description("This event is fired when the download is successfully completed.")> _
    Public Event DownloadCompleted(ByVal sender As Object, ByVal e As EventArgs)

    <Category("Quararex"), _
Description("This event is fired if the download has been cancelled.")> _
    Public Event DownloadCancelled(ByVal sender As Object, ByVal e As EventArgs)

#Region " DOWNLOAD CODE "
    ' Global variables.
    Private WithEvents _myFtpClient As MinoLor.FtpClient
    Private _nameFileSetup As String

    Private WithEvents _bw As BackgroundWorker
    Private _DownloadPath As String

    ''' <summary>
    ''' Local location in which download the files.
    ''' </summary>
    <Category("Quararex"), _
    Description("Path in which download the files.")>
    Public Property DownloadPath As String
        Get
            Return _DownloadPath
        End Get
        Set(value As String)
            _DownloadPath = value
        End Set
    End Property

    Private _FTPContentPath As String

    ''' <summary>
    ''' FTP path containing the content to download.
    ''' </summary>
    <Category("Quararex"), _
   Description("FTP path containing the content to download.")>
    Public Property FTPContentPath As String
        Get
            Return _FTPContentPath
        End Get
        Set(value As String)
            _FTPContentPath = value
        End Set
    End Property

    ' This method in executed in the DoWork event. It means that the download is performed in a differente thread.
    ' It is possible to add code the check if the operation should be cancelled but i omitted it.
    Private Sub _bw_DoWork(sender As Object, e As DoWorkEventArgs) Handles _bw.DoWork
        _bw.ReportProgress(0)

        _myFtpClient.ContentPath = FTPContentPath

        Dim ftpContent As FTPFileData()
        ftpContent = _myFtpClient.GetFtpFileDataList(_myFtpClient.ContentPath)

        Dim i As Integer
        For i = 0 To ftpContent.Length - 1 Step 1
            If ftpContent(i).Type = FTPObjectType.File Then

                If ftpContent(i).FileName = "quararexwv.zip" Then
                    Dim ftpRes As FTPDownloadFileStatus
                    ' remote, local
                    ftpRes = _myFtpClient.DownloadFile(_myFtpClient.ContentPath, ftpContent(i).FileName, DownloadPath, _bw, ftpContent(i).Size)

                    If ftpRes = FTPDownloadFileStatus.Success Then
                        Exit Sub
                    ElseIf ftpRes = FTPDownloadFileStatus.Cancelled Then
                        e.Cancel = True
                        Exit Sub
                    Else
                        Exit For
                    End If

                End If

            End If
        Next
        ' A failed download or a folder without the archive ends the worker with an error.
        Throw New IO.IOException("quararexwv.zip could not be downloaded from " & FTPContentPath)
    End Sub

    Private Sub FTPDownload_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        _myFtpClient = New MinoLor.FtpClient
        _myFtpClient.Username = "<FTP_USERNAME>"
        _myFtpClient.Password = "<FTP_PASSWORD>"
        ButtonCancel.Visible = False

    End Sub

    ' The progress chanted event is thrown in the UI thread so it's safe to edit the interface with the data it receive.
    Private Sub _bw_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles _bw.ProgressChanged
        If e.ProgressPercentage = 0 Then
            ProgressBarDownload.Maximum = 100
            ProgressBarDownload.Value = 0
            LabelFile.Text = _nameFileSetup
            ButtonCancel.Visible = True
            ButtonStartDownload.Enabled = False
        ElseIf e.ProgressPercentage = 100 Then

        Else
            ProgressBarDownload.Value = e.ProgressPercentage
        End If
    End Sub

    Private Sub _myFtpClient_DownloadFileCancelled(ByVal sender As Object, ByVal e As MinoLor.FTPClientDownloadEventArgs) _
  Handles _myFtpClient.DownloadFileCancelled
    End Sub

    Private Sub _myFtpClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As MinoLor.FTPClientDownloadEventArgs) _
        Handles _myFtpClient.DownloadFileCompleted
    End Sub

    ' This method is fired when a chunk of data is catched from the FTP and the value BytesDownloaded and Dimension 
    ' represent respectively the part of the file downloaded and the total size of the file.
    ' The value is sended to the BackgroundWorker to report a progress to the UI thread (message ReportProgress). The BackgroundWorker 
    ' fires the ProgressChanged event.
    Private Sub _myFtpClient_DownloadFileProgressChanged(ByVal sender As Object, ByVal e As MinoLor.FTPClientDownloadEventArgs) _
        Handles _myFtpClient.DownloadFileProgressChanged
        Try
            Dim percentage As Integer
            percentage = CInt(Math.Floor((e.BytesDownloaded * 100) / e.Dimension))

            _bw.ReportProgress(percentage)
        Catch ex As Exception

        End Try
    End Sub


    Private Sub _myFtpClient_DownloadFileStarted(ByVal sender As Object, ByVal e As MinoLor.FTPClientDownloadEventArgs) _
        Handles _myFtpClient.DownloadFileStarted
        _nameFileSetup = e.FileName

        ' reset the progress bar for the new download.
        If _bw IsNot Nothing Then
            _bw.ReportProgress(0)
        End If
    End Sub

    Private Sub _bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _bw.RunWorkerCompleted
        ProgressBarDownload.Value = 0
        ButtonCancel.Visible = False
        ButtonStartDownload.Enabled = True
        If e.Error Is Nothing Then
            If e.Cancelled Then
                LabelFile.Text = "Download cancelled"
                RaiseEvent DownloadCancelled(Me, New System.EventArgs())
            Else
                LabelFile.Text = "Download completed in " + Me.DownloadPath
                RaiseEvent DownloadCompleted(Me, New System.EventArgs())
            End If
        Else
            MessageBox.Show(e.Error.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            RaiseEvent DownloadCancelled(Me, New System.EventArgs())
        End If
    End Sub

    Private Sub ButtonStartDownload_Click(sender As System.Object, e As System.EventArgs) Handles ButtonStartDownload.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            StartDownload()

        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ButtonCancel_Click(sender As System.Object, e As System.EventArgs) Handles ButtonCancel.Click
        Try
            _bw.CancelAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub StartDownload()
        _bw = Nothing
        _bw = New BackgroundWorker

        _bw.WorkerReportsProgress = True
        _bw.WorkerSupportsCancellation = True
        _bw.RunWorkerAsync()
    End Sub

#End Region

End Class
