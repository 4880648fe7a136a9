Imports System.Globalization
Imports System.Threading
Imports QuadeRia.My
Imports MinoLor.Data

''' <summary>
''' The start's checks that ask the user nothing, on files under the program's folder (the test
''' host's, as Application.ExecutablePath gives it).
''' </summary>
Public Class StartTests
    Implements IDisposable

    ''' <summary>
    ''' The checks look for Frontend and Backend under the test host's folder, which all tests
    ''' share; Dispose deletes both folders again.
    ''' </summary>
    Private ReadOnly _appFolder As String = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
    Private ReadOnly _folder As String = NewFolder()
    ''' <summary>
    ''' This is captured before the constructor switches to de-DE and is restored in Dispose.
    ''' </summary>
    Private ReadOnly _culture As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        ' Both compact dates are set to Today for every test; the settings test later expects
        ' LastFrontendCompact to read back as Today.
        MySettings.Default.LastBackendCompact = Today
        MySettings.Default.LastFrontendCompact = Today
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = _culture
        For Each created In {"Frontend", "Backend"}
            If Directory.Exists(Path.Combine(_appFolder, created)) Then Directory.Delete(Path.Combine(_appFolder, created), True)
        Next
    End Sub

    <Fact>
    Public Sub MissingFrontendIsRestoredFromItsCompactedCopy()
        Directory.CreateDirectory(Path.Combine(_appFolder, "Frontend"))
        ' Only the compacted copy exists. The check restores it under the regular name, points
        ' FrontendDb at it and expects the script's version 1.012.
        MakeDb(Path.Combine(_appFolder, "Frontend", "quararexwv-compacted.jalnelin"), "frontend")

        Assert.True(CheckFrontendDb())
        Assert.Equal(Path.Combine(_appFolder, "Frontend\quararexwv.jalnelin"), MySettings.Default.FrontendDb)
        Assert.Equal("1.012", New Frontend.DataManager(MySettings.Default.FrontendDb).GetVersion())
    End Sub

    <Fact>
    Public Sub LinkedOutdatedBackendIsUpdatedAndRelinked()
        Dim frontend = MakeDb(Path.Combine(_folder, "quararexwv.jalnelin"), "frontend")
        Dim backend = MakeDb(Path.Combine(_folder, "quararexb.accdb"), "backend")
        ' The backend's version is put below 1.012, and the frontend's links in MSysObjects are
        ' pointed at it.
        Scalar(backend, "UPDATE z_tblVersionBE SET Version = ?", "1.011")
        Scalar(frontend, "UPDATE MSysObjects SET Connect = ?", ";DATABASE=" & backend)
        MySettings.Default.FrontendDb = frontend

        Using dialogs As New Dialogs()
            ' Exactly one message, naming version 1.011, is shown and answered with OK. After that
            ' the backend is at 1.012 and is linked and stored in the settings.
            Assert.True(CheckBackendDb(False))
            Assert.Contains("Version der ausgewählten Datenbank: 1.011", dialogs.Texts.Single())
        End Using
        Assert.Equal(backend, MySettings.Default.BackendDb)
        Assert.Equal("1.012", DataUtility.GetBackendVersion(backend))
        Assert.Equal(backend, New Frontend.DataManager(frontend).GetLinkedBackend())
    End Sub

    <Fact>
    Public Sub BackendWithoutGuidGetsAGuidAndItsPath()
        Dim backend = MakeDb(Path.Combine(_folder, "quararexb.accdb"), "backend")
        MySettings.Default.BackendDb = backend

        ' The backend starts with no GUID; the check writes one that parses and records the
        ' backend's own path.
        CheckBackendGUIDAndLastPath()
        Assert.True(Guid.TryParse(DataUtility.GetBackendGUID(backend), Nothing))
        Assert.Equal(backend, DataUtility.GetBackendLastPath(backend))
    End Sub

    <Fact>
    Public Sub LocalIniTellsWhetherAnUpdateIsAvailable()
        MySettings.Default.FrontendDb = MakeDb(Path.Combine(_folder, "quararexwv.jalnelin"), "frontend")
        Directory.CreateDirectory(LocalUpdatePath)
        Dim ini = Path.Combine(LocalUpdatePath, "quararexwv.ini")

        ' The ini's version is compared with the frontend's 1.012, so 1.013 means an update and
        ' 1.011 does not. A missing ini also answers False rather than throwing.
        File.WriteAllText(ini, "1.013" & vbCrLf)
        Assert.True(UpdateManager.UpdateAvailable(False))
        File.WriteAllText(ini, "1.011" & vbCrLf)
        Assert.False(UpdateManager.UpdateAvailable(False))
        File.Delete(ini)
        Assert.False(UpdateManager.UpdateAvailable(False))
    End Sub

    <Fact>
    Public Sub UserSettingsReadBackTheirValuesAfterASave()
        MySettings.Default.Save()
        ' A new instance reads the saved values, so the defaults and today's date survive the
        ' save.
        Dim again As New MySettings()
        Assert.Equal("quararex", again.AppName)
        Assert.Equal("de-DE", again.Language)
        Assert.Equal(30, again.BackendCompactIntervalDays)
        Assert.Equal(Today, again.LastFrontendCompact)
        Assert.Equal(MySettings.Default.DevMode, again.DevMode)
    End Sub
End Class
