Imports System.Globalization
Imports System.Threading
Imports QuadeRia.My
Imports MinoLor.Data

''' <summary>
''' The update through the update server's stand-in (the test command starts it on 127.0.0.1:2121
''' and names its folder in QUARAREX_FTP_ROOT), each test in a server folder of its own.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' The folder of the running executable; Dispose deletes the Backend folder beneath it so that
    ''' one test cannot leave that folder behind for the next.
    ''' </summary>
    Private ReadOnly _appFolder As String = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
    Private ReadOnly _folder As String = NewFolder()
    ''' <summary>
    ''' The server root comes from QUARAREX_FTP_ROOT, and a GUID-named subfolder gives each test
    ''' instance its own server files.
    ''' </summary>
    Private ReadOnly _serverFolder As String = Path.Combine(Environment.GetEnvironmentVariable("QUARAREX_FTP_ROOT"), Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' This field captures the thread culture before the constructor replaces it, so Dispose can
    ''' restore it.
    ''' </summary>
    Private ReadOnly _culture As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        ' Each test runs under de-DE, a culture that uses a comma as its decimal separator; the
        ' dialog texts checked later are in German.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Directory.CreateDirectory(_serverFolder)
        ' The URL path is only the GUID folder name, so the server resolves it below its root
        ' folder.
        Dim serverUrl = "ftp://127.0.0.1:2121/" & Path.GetFileName(_serverFolder)
        ' The ini check and the archive download both point at the same per-test folder.
        MySettings.Default("UpdateIniServer") = serverUrl
        MySettings.Default("UpdateDownloadServer") = serverUrl
        MySettings.Default.DevMode = False
        ' Each test gets a fresh frontend database inside its own temporary folder.
        MySettings.Default.FrontendDb = MakeDb(Path.Combine(_folder, "quararexwv.jalnelin"), "frontend")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = _culture
        If Directory.Exists(Path.Combine(_appFolder, "Backend")) Then Directory.Delete(Path.Combine(_appFolder, "Backend"), True)
    End Sub

    <Fact>
    Public Sub ServerIniTellsWhetherANewerVersionIsAvailable()
        ' When the server reports 1.012, no update is found, and the downloaded ini stays in the
        ' local update folder.
        File.WriteAllText(Path.Combine(_serverFolder, "quararexwv.ini"), "1.012" & vbCrLf)
        Assert.False(UpdateManager.UpdateAvailable(True))
        Assert.True(File.Exists(Path.Combine(LocalUpdatePath, "quararexwv.ini")))

        ' When the server reports 1.013, an update is found, and the local ini copy is gone.
        File.WriteAllText(Path.Combine(_serverFolder, "quararexwv.ini"), "1.013" & vbCrLf)
        Assert.True(UpdateManager.UpdateAvailable(True))
        Assert.False(File.Exists(Path.Combine(LocalUpdatePath, "quararexwv.ini")))

        ' When the server has no ini, the check reports no update instead of failing.
        File.Delete(Path.Combine(_serverFolder, "quararexwv.ini"))
        Assert.False(UpdateManager.UpdateAvailable(True))
    End Sub

    <Fact>
    Public Sub AFolderWithoutTheArchiveEndsTheDownloadAsCancelledAndItCanBeRetried()
        Dim ended As String = Nothing
        Using dialogs As New Dialogs(), form As New Form(), download As New FTPDownload()
            AddHandler download.DownloadCompleted, Sub() ended = "completed"
            AddHandler download.DownloadCancelled, Sub() ended = "cancelled"
            form.Controls.Add(download)
            form.Show()
            download.FTPContentPath = CStr(MySettings.Default("UpdateDownloadServer"))
            download.DownloadPath = _folder
            download.StartDownload()
            ' The loop pumps window messages until one of the two handlers sets ended; it has no
            ' timeout.
            Do While ended Is Nothing
                System.Windows.Forms.Application.DoEvents()
            Loop
            Assert.Equal("cancelled", ended)
            ' Exactly one dialog is expected, and it names the missing archive.
            Assert.StartsWith("quararexwv.zip could not be downloaded", dialogs.Texts.Single().Trim())
            ' The start button is enabled again and Cancel is hidden, so the download can be
            ' started again.
            Assert.True(download.ButtonStartDownload.Enabled)
            Assert.False(download.ButtonCancel.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateIsDownloadedInstalledAndApplied()
        ' The stub archive is found five folders above the test base directory.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "UpdateServer", "quararexwv.zip"), Path.Combine(_serverFolder, "quararexwv.zip"))
        Dim backend = MakeDb(Path.Combine(_folder, "quararexb.accdb"), "backend")
        MySettings.Default.BackendDb = backend
        Call New Frontend.DataManager(MySettings.Default.FrontendDb).LinkBackend(backend)

        Using dialogs As New Dialogs()
            Using download As New FormDownloadUpdate()
                Assert.Equal(DialogResult.OK, download.ShowDialog())
            End Using
            ' A successful download switches update checks to the local copy.
            Assert.True(MySettings.Default.CheckLocallyForUpdates)
            Process.Start(Path.Combine(LocalUpdateUnzippedPath, QuararexSetupExeName), "/SILENT").WaitForExit()
            Assert.Contains("quararex_setup /SILENT", File.ReadAllText(Path.Combine(LocalUpdatePath, "quararex_setup.log")))
            ' Once the setup has run, a check with False still reports the 1.013 update.
            Assert.True(UpdateManager.UpdateAvailable(False))

            Using update As New FormUpdate()
                update.ShowDialog()
            End Using
            ' Only the first trimmed line of each dialog is compared, and the two dialogs must
            ' appear in this order.
            Assert.Equal({"Beschreibungen der Datenbankupdates:", "Das Update wurde erfolgreich abgeschlossen!"},
                         dialogs.Texts.Select(Function(t) t.Trim().Split(ControlChars.Cr, ControlChars.Lf)(0).Trim()))
        End Using
        Assert.Equal("1.013", New Frontend.DataManager(MySettings.Default.FrontendDb).GetVersion())
        Assert.Equal("1.013", DataUtility.GetBackendVersion(backend))
        ' Applying the update leaves exactly one backup copy of the frontend.
        Assert.Single(Directory.GetFiles(Path.Combine(_folder, "backup"), "frontend_copy_*.jalnelin"))
    End Sub
End Class
