' Defines the key names for settings kept on this machine only, as string constants, so callers
' share one spelling of each key instead of repeating literal text.
Namespace Data.Local
''' <summary>
''' Local settings, that means we don't want them to sync to the server (not all clients are the same)
''' </summary>
''' <remarks></remarks>
Public Module SettingNames

    ''' <summary>
    ''' Each value is the stored key itself, so changing one means settings already saved under the
    ''' old text are no longer found through that constant.
    ''' </summary>
    Public Const LS_LICENCEKEY As String = "LicenceKey"
    Public Const LS_UPDATECHECKINTERVALDAYS As String = "UpdateCheckIntervalDays"
    Public Const LS_LASTUPDATECHECK As String = "LastUpdateCheck"

    ''' <summary>
    ''' Besides this overall key, each record kind (contacts, works, documents, hanging plans,
    ''' hanging plan items) has one key per direction, remote-to-local and local-to-remote, so each
    ''' direction is tracked separately.
    ''' </summary>
    Public Const LS_LASTSYNC As String = "LastSync"
    Public Const LS_LASTSYNC_CONTACTS_REMOTETOLOCAL As String = "LastSyncContactsRemoteToLocal"
    Public Const LS_LASTSYNC_CONTACTS_LOCALTOREMOTE As String = "LastSyncContactsLocalToRemote"
    Public Const LS_LASTSYNC_WORKS_REMOTETOLOCAL As String = "LastSyncWorksRemoteToLocal"
    Public Const LS_LASTSYNC_WORKS_LOCALTOREMOTE As String = "LastSyncWorksLocalToRemote"
    Public Const LS_LASTSYNC_DOCUMENTS_REMOTETOLOCAL As String = "LastSyncDocumentsRemoteToLocal"
    Public Const LS_LASTSYNC_DOCUMENTS_LOCALTOREMOTE As String = "LastSyncDocumentsLocalToRemote"
    Public Const LS_LASTSYNC_HANGINGPLANS_REMOTETOLOCAL As String = "LastSyncHangingPlansRemoteToLocal"
    Public Const LS_LASTSYNC_HANGINGPLANS_LOCALTOREMOTE As String = "LastSyncHangingPlansLocalToRemote"
    Public Const LS_LASTSYNC_HANGINGPLANITEMS_REMOTETOLOCAL As String = "LastSyncHangingPlanItemsRemoteToLocal"
    Public Const LS_LASTSYNC_HANGINGPLANITEMS_LOCALTOREMOTE As String = "LastSyncHangingPlanItemsLocalToRemote"

    Public Const LS_LICENCEKEY_BLACKLISTED As String = "LicenceKeyBlacklisted"

End Module
End Namespace
