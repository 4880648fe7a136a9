Imports QuadeRia.My

''' <summary>
''' Opening the front end in Access, with the Access program's stand-in registered.
''' </summary>
Public Class AccessStartTests

    Public Sub New()
        ' The constructor registers AccessApp, so every test sees it as the Access program.
        AccessApp.Program.Register()
    End Sub

    <Fact>
    Public Sub StartQuararexOpensTheFrontendInTheRegisteredAccess()
        Dim frontend = MakeDb(Path.Combine(NewFolder(), "quararexwv.jalnelin"), "frontend")
        MySettings.Default.FrontendDb = frontend
        ' An old log is deleted so the wait below sees only this start's log.
        If File.Exists(AccessApp.Program.LogFile) Then File.Delete(AccessApp.Program.LogFile)

        ' A result of 0 would mean no process was started.
        Dim processId = StartQuararex(AccessVersion.Access2010)
        Assert.NotEqual(0, processId)
        ' The loop waits at most 100 × 100 ms, about 10 seconds, for the log.
        For i = 1 To 100
            If File.Exists(AccessApp.Program.LogFile) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.EndsWith("AccessApp /NOSTARTUP " & frontend, File.ReadAllText(AccessApp.Program.LogFile).Trim())
    End Sub

    <Fact>
    Public Sub PathOfARegisteredAndAnUnregisteredVersion()
        ' A registered version gives its command line with the %1 placeholder. An unregistered one
        ' gives 0 and shows exactly one message, which Dialogs answers.
        Assert.EndsWith("AccessApp.exe"" /NOSTARTUP ""%1""", CStr(cStart.PfadErmitteln("16")))
        Using dialogs As New Dialogs()
            Assert.Equal(0, cStart.PfadErmitteln("9"))
            Assert.Contains("Für diese Anwendung wird die Access-Version 9 benötigt.", dialogs.Texts.Single())
        End Using
    End Sub
End Class
