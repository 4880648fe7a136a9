' Runs the application update on a BackgroundWorker while the form shows progress. Load opens a
' frontend DataManager on the local update database, shows any update descriptions for the current
' backend version, and only then starts the worker. On the worker thread,
' UpdateManager.StartUpdate raises start, progress and end events, which are relayed through
' ReportProgress so the bar and label change on the UI thread. Completion reports success or
' failure and closes the form, and closing disposes the DataManager.
Imports MinoLor

Public Class FormUpdate

    ''' <summary>
    ''' WithEvents is required for the Handles clause that relays this manager's events.
    ''' </summary>
    Dim WithEvents _updateManager As New UpdateManager
    ''' <summary>
    ''' Kept in a field so FormClosing can dispose it; it stays Nothing if Load failed before it was
    ''' created.
    ''' </summary>
    Dim _fdmUpdate As Data.Frontend.DataManager

    Private Sub FormUpdate_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If _fdmUpdate IsNot Nothing Then
            _fdmUpdate.Dispose()
        End If
    End Sub

    Private Sub FormUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            _fdmUpdate = New Data.Frontend.DataManager(My.Computer.FileSystem.CombinePath(modTools.LocalUpdatePath, modTools.FrontendDbName))
            ' Descriptions are looked up for the version read from the backend database configured
            ' in the settings.
            Dim dbVersionDescription As String = _fdmUpdate.GetBackendVersionDescriptionRange(Data.DataUtility.GetBackendVersion(My.Settings.BackendDb))
            If Not String.IsNullOrEmpty(dbVersionDescription) Then
                MessageBox.Show(String.Format(TranslationHelper.Translate("Beschreibungen der Datenbankupdates:") & vbCrLf & vbCrLf & "{0}", dbVersionDescription), Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' The modal message box above must be dismissed first, so the update starts only after
            ' the user has read the descriptions.
            BackgroundWorker1.RunWorkerAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        _updateManager.StartUpdate()
    End Sub

    ''' <summary>
    ''' Raised on the worker thread inside StartUpdate; ReportProgress requires
    ''' WorkerReportsProgress to be enabled and hands the value and message to ProgressChanged on
    ''' the UI thread.
    ''' </summary>
    Private Sub _updateManager_Operation(sender As Object, e As UpdateManagerEventArgs) Handles _updateManager.OperationStart, _updateManager.OperationProgress, _updateManager.OperationEnd
        BackgroundWorker1.ReportProgress(e.Progress, e.Message)
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' ProgressBar.Value throws if the reported value lies outside the bar's Minimum to Maximum
        ' range.
        ProgressBarOperation.Value = e.ProgressPercentage
        LabelOperation.Text = e.UserState.ToString
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            ' e.Error is set when StartUpdate throws out of DoWork.
            If e.Error IsNot Nothing Then
                MessageBox.Show(TranslationHelper.Translate("Das Update konnte nicht vollständig abgeschlossen werden!"), Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(TranslationHelper.Translate("Das Update wurde erfolgreich abgeschlossen!"), Me.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Closing raises FormClosing, which disposes the DataManager.
            Me.Close()

        Catch ex As Exception
        End Try

    End Sub
End Class
