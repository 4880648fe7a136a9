' Runs a five-stage data sync from a form and shows its progress. The start button builds a Sync
' from the licence serial number, the backend setting and the local database path. It then awaits
' each table sync in a fixed order: contacts, works, documents, hanging plans, hanging plan items.
' Each stage reports percentages through its own Progress(Of Integer) into a bar and label. A
' shared CancellationTokenSource lets the cancel button end the run before later stages, and
' _taskIsRunning blocks closing the form while a run is active.
Imports System.ComponentModel
Imports SyteLix
Imports MinoLor
Imports System.Threading

Public Class FormSync

    ''' <summary>
    ''' Set True by the start click and reset on cancel, error or completion; OnClosing reads it to
    ''' refuse closing mid-run.
    ''' </summary>
    Private _taskIsRunning As Boolean
    ''' <summary>
    ''' Replaced on every run and Nothing until the first start.
    ''' </summary>
    Private _cts As CancellationTokenSource

    ''' <summary>
    ''' The Progress objects are created on the UI thread, so this callback runs there and can touch
    ''' controls; a report of 45 shows the bar at 45 and the label "45%".
    ''' </summary>
    Private Sub ReportContactsProgress(progress As Integer)
        prbSyncContacts.Value = progress
        lblSyncContactsPerc.Text = progress & "%"
    End Sub

    Private Sub ReportWorksProgress(progress As Integer)
        prbSyncWorks.Value = progress
        lblSyncWorksPerc.Text = progress & "%"
    End Sub

    Private Sub ReportDocumentsProgress(progress As Integer)
        prbSyncDocuments.Value = progress
        lblSyncDocumentsPerc.Text = progress & "%"
    End Sub

    Private Sub ReportHangingPlansProgress(progress As Integer)
        prbSyncHangingPlans.Value = progress
        lblSyncHangingPlansPerc.Text = progress & "%"
    End Sub

    Private Sub ReportHangingPlanItemsProgress(progress As Integer)
        prbSyncHangingPlanItems.Value = progress
        lblSyncHangingPlanItemsPerc.Text = progress & "%"
    End Sub

    ''' <summary>
    ''' Called after the sync has been cancelled
    ''' </summary>
    Private Sub OnSyncTaskCancelled()
        ' The outer Finally in btnStartSync_Click also runs after the caller's Exit Sub and
        ' repeats this button and flag reset.
        txtLog.AppendText(vbCrLf & "Sync cancelled!")
        btnStartSync.Enabled = True
        btnCancelSync.Enabled = False
        _taskIsRunning = False
    End Sub

    ''' <summary>
    ''' Call back function executed before closing the form
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        MyBase.OnClosing(e)

        ' Cancelling the event keeps the form open until the running sync finishes.
        If _taskIsRunning Then
            e.Cancel = True
            MessageBox.Show("Sync is still running. Please wait!", ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub FormSync_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set controls status when form loads
        btnCancelSync.Enabled = False
        lblAzureAppServiceAddress.Text = Sync.CloudServiceUrl
    End Sub

    Private Sub btnCancelSync_Click(sender As Object, e As EventArgs) Handles btnCancelSync.Click
        txtLog.AppendText(vbCrLf & "Cancellation requested...")
        ' The cancel button is enabled only while a run is active, so _cts has already been
        ' created when this runs.
        _cts.Cancel()
    End Sub

    Private Async Sub btnStartSync_Click(sender As Object, e As EventArgs) Handles btnStartSync.Click

        Dim appLicence As Licence = New Licence()

        ' Disable sync button
        btnStartSync.Enabled = False
        btnCancelSync.Enabled = True
        _taskIsRunning = True

        ' Reset Progress Bars
        prbSyncContacts.Value = 0
        prbSyncWorks.Value = 0
        prbSyncDocuments.Value = 0
        prbSyncHangingPlans.Value = 0
        prbSyncHangingPlanItems.Value = 0

        ' Progress delegates
        Dim progressContactsIndicator = New Progress(Of Integer)(AddressOf ReportContactsProgress)
        Dim progressWorksIndicator = New Progress(Of Integer)(AddressOf ReportWorksProgress)
        Dim progressDocumentsIndicator = New Progress(Of Integer)(AddressOf ReportDocumentsProgress)
        Dim progressHangingPlansIndicator = New Progress(Of Integer)(AddressOf ReportHangingPlansProgress)
        Dim progressHangingPlanItemsIndicator = New Progress(Of Integer)(AddressOf ReportHangingPlanItemsProgress)

        ' Init cancellation token (dispose if already existed)
        If _cts IsNot Nothing Then
            _cts.Dispose()
        End If
        _cts = New CancellationTokenSource()

        Try
            ' The numeric serial becomes the string user key that Sync receives.
            Dim syncUserKey As Int32 = appLicence.GetQuararexSerialNumber
            Dim syncInstance = New Sync(syncUserKey.ToString, My.Settings.BackendDb, LocalDbFullPath)
            txtLog.AppendText(vbCrLf & "Sync UserKey: " & appLicence.GetQuararexSerialNumber)

            txtLog.AppendText(vbCrLf & "Sync of tblContact ...")
            ' Each stage catches its own cancellation, so a cancel stops the sequence at that
            ' stage and skips UpdateLastSync.
            Try
                Await syncInstance.SyncContactsAsync(progressContactsIndicator, _cts.Token)
            Catch ex As OperationCanceledException
                OnSyncTaskCancelled()
                Exit Sub
            End Try

            txtLog.AppendText(vbCrLf & "Sync of tblWork ...")
            Try
                Await syncInstance.SyncWorksAsync(progressWorksIndicator, _cts.Token)
            Catch ex As OperationCanceledException
                OnSyncTaskCancelled()
                Exit Sub
            End Try

            txtLog.AppendText(vbCrLf & "Sync of tblDocument ...")
            Try
                Await syncInstance.SyncDocumentsAsync(progressDocumentsIndicator, _cts.Token)
            Catch ex As OperationCanceledException
                OnSyncTaskCancelled()
                Exit Sub
            End Try

            txtLog.AppendText(vbCrLf & "Sync of tblHangingPlans ...")
            Try
                Await syncInstance.SyncHangingPlansAsync(progressHangingPlansIndicator, _cts.Token)
            Catch ex As OperationCanceledException
                OnSyncTaskCancelled()
                Exit Sub
            End Try

            txtLog.AppendText(vbCrLf & "Sync of tblHangingPlanItems ...")
            Try
                Await syncInstance.SyncHangingPlanItemsAsync(progressHangingPlanItemsIndicator, _cts.Token)
            Catch ex As OperationCanceledException
                OnSyncTaskCancelled()
                Exit Sub
            End Try

            ' Completion is logged before the last-sync update, so if that update fails, the log
            ' shows both this line and the error.
            txtLog.AppendText(vbCrLf & "Sync completed!")

            ' Update tblLastSync to store the timestamp
            Await syncInstance.UpdateLastSync()
        Catch ex As Exception
            ' Any other failure in any stage or in UpdateLastSync ends the run without retry and
            ' is passed to the trace helper.
            txtLog.AppendText(vbCrLf & "Sync error!!")
            TraceHelper.WriteTraceException(ex, 0)
        Finally
            ' Runs on every exit path, including the Exit Sub taken after a cancellation.
            btnStartSync.Enabled = True
            btnCancelSync.Enabled = False
            _taskIsRunning = False
        End Try

    End Sub

End Class
