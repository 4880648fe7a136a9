Imports System.IO.Compression
Public Class FormDownloadUpdate
  Private Sub FormDownloadUpdate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim contentPath As String
    Using dm As New MinoLor.Data.Frontend.DataManager(My.Settings.FrontendDb)
      ' DevMode picks the development download server instead of the production one.
      If My.Settings.DevMode Then
        contentPath = My.Settings.UpdateDownloadServerDev
      Else
        contentPath = My.Settings.UpdateDownloadServer
      End If
    End Using
    FtpDownload1.FTPContentPath = contentPath
    FtpDownload1.DownloadPath = LocalUpdatePath
    ' The download lands in LocalUpdatePath, which is where the completed handler looks for the
    ' zip archive.
    FtpDownload1.StartDownload()
  End Sub


  Private Sub FtpDownload1_DownloadCancelled(sender As Object, e As EventArgs) Handles FtpDownload1.DownloadCancelled
    Try
      ' Closing with Cancel lets the caller tell an aborted download apart from a finished one.
      MessageBox.Show(MinoLor.TranslationHelper.Translate("Der Download wurde abgebrochen!"), Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
      Me.DialogResult = Windows.Forms.DialogResult.Cancel
      Me.Close()
    Catch ex As Exception
      MessageBox.Show(ex.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Sub FtpDownload1_DownloadCompleted(sender As Object, e As EventArgs) Handles FtpDownload1.DownloadCompleted
    Try
      Dim ZipFileName As String = My.Computer.FileSystem.CombinePath(LocalUpdatePath, "quararexwv.zip")
      Dim TargetDirectory As String = LocalUpdateUnzippedPath
      ' The target is cleared first because ExtractToDirectory throws if a file it would write
      ' already exists there.
      If My.Computer.FileSystem.DirectoryExists(TargetDirectory) Then
        My.Computer.FileSystem.DeleteDirectory(TargetDirectory, FileIO.DeleteDirectoryOption.DeleteAllContents)
      End If
      ZipFile.ExtractToDirectory(ZipFileName, TargetDirectory)

      ' The flag is set only after extraction succeeds; if deleting or extracting throws, it is
      ' skipped and the dialog stays open with the error shown.
      My.Settings.CheckLocallyForUpdates = True
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()

    Catch ex As Exception
      MessageBox.Show(ex.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub


End Class
