Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Runs the start-up checks before FormStart opens; the start ends when one answers False.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            SetTracing()
            SetLanguage()
            CreateLocalDb()
            e.Cancel = Not (CheckFrontendDb() AndAlso CheckBackendDb(False))
        End Sub

    End Class

End Namespace
