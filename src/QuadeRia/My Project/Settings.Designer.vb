Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.Configuration.SettingsProvider(GetType(Global.System.Configuration.LocalFileSettingsProvider))>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
#If _MyType = "WindowsForms" Then
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property FrontendDb() As String
            Get
                Return CType(Me("FrontendDb"), String)
            End Get
            Set(value As String)
                Me("FrontendDb") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property BackendDb() As String
            Get
                Return CType(Me("BackendDb"), String)
            End Get
            Set(value As String)
                Me("BackendDb") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("de-DE")>
        Public Property Language() As String
            Get
                Return CType(Me("Language"), String)
            End Get
            Set(value As String)
                Me("Language") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("quararex")>
        Public Property AppName() As String
            Get
                Return CType(Me("AppName"), String)
            End Get
            Set(value As String)
                Me("AppName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property DevMode() As Boolean
            Get
                Return CType(Me("DevMode"), Boolean)
            End Get
            Set(value As Boolean)
                Me("DevMode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property CheckLocallyForUpdates() As Boolean
            Get
                Return CType(Me("CheckLocallyForUpdates"), Boolean)
            End Get
            Set(value As Boolean)
                Me("CheckLocallyForUpdates") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
        Public Property LastFrontendCompact() As Date
            Get
                Return CType(Me("LastFrontendCompact"), Date)
            End Get
            Set(value As Date)
                Me("LastFrontendCompact") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("30")>
        Public Property FrontendCompactIntervalDays() As Integer
            Get
                Return CType(Me("FrontendCompactIntervalDays"), Integer)
            End Get
            Set(value As Integer)
                Me("FrontendCompactIntervalDays") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
        Public Property LastBackendCompact() As Date
            Get
                Return CType(Me("LastBackendCompact"), Date)
            End Get
            Set(value As Date)
                Me("LastBackendCompact") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("30")>
        Public Property BackendCompactIntervalDays() As Integer
            Get
                Return CType(Me("BackendCompactIntervalDays"), Integer)
            End Get
            Set(value As Integer)
                Me("BackendCompactIntervalDays") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("ftp://ftp.updates.example")>
        Public ReadOnly Property UpdateIniServer() As String
            Get
                Return CType(Me("UpdateIniServer"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("ftp://ftp.updates.example/dev")>
        Public ReadOnly Property UpdateIniServerDev() As String
            Get
                Return CType(Me("UpdateIniServerDev"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("ftp://ftp.jalnelin.de")>
        Public ReadOnly Property UpdateDownloadServer() As String
            Get
                Return CType(Me("UpdateDownloadServer"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("ftp://ftp.jalnelin.de/dev")>
        Public ReadOnly Property UpdateDownloadServerDev() As String
            Get
                Return CType(Me("UpdateDownloadServerDev"), String)
            End Get
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.QuadeRia.My.MySettings
            Get
                Return Global.QuadeRia.My.MySettings.Default
            End Get
        End Property

    End Module
End Namespace
