Imports MinoLor.Data.Local

Public Class LocalDbTests
    ''' <summary>
    ''' Every test instance gets a fresh local database built from the local script.
    ''' </summary>
    Private ReadOnly _local As String = MakeDb(Path.Combine(NewFolder(), "quararexlocal.accdb"), "local")

    <Fact>
    Public Sub SettingsAreReadInsertedAndSet()
        Using ldb As New LocalDb(_local)
            ' A setting that does not exist reads as Nothing.
            Assert.Null(ldb.GetSettingValue("LastSync"))
            ldb.InsertSetting("LastSync", "datetime", "", "Datetime of the last sync operation in EN-US format.")
            ' A second insert under the same name is ignored. The value stays "" and the count
            ' below stays 1.
            ldb.InsertSetting("LastSync", "datetime", "", "again")
            Assert.Equal("", ldb.GetSettingValue("LastSync"))
            ' The date is stored as a US-style string, month first with a 12-hour clock, and
            ' parses back to the same value.
            ldb.SetSettingValueDate("LastSync", #3/4/2021 5:06:07 PM#)
            Assert.Equal("3/4/2021 5:06:07 PM", ldb.GetSettingValue("LastSync"))
            Assert.Equal(#3/4/2021 5:06:07 PM#, ldb.GetSettingValueDate("LastSync"))
            ' SetSettingValue creates a setting that does not exist yet.
            ldb.SetSettingValue("New", "x")
            Assert.Equal("x", ldb.GetSettingValue("New"))
            ' The local script gives the update check interval a default of 7.
            Assert.Equal(7, CInt(ldb.GetSettingValue(LS_UPDATECHECKINTERVALDAYS)))

            Assert.False(ldb.GetLicenceKeyBlacklisted())
            ldb.SetSettingValue(LS_LICENCEKEY_BLACKLISTED, "1")
            Assert.True(ldb.GetLicenceKeyBlacklisted())
            ldb.SetSettingValue(LS_LICENCEKEY, "abc")
            Assert.Equal("abc", ldb.GetLicenceKey())
        End Using
        Assert.Equal(1L, Scalar(_local, "SELECT COUNT(*) FROM tblSetting WHERE dtName = 'LastSync'"))
    End Sub

    <Fact>
    Public Sub RecentBackendsComeNewestFirstAndOnce()
        Using ldb As New LocalDb(_local)
            Assert.Empty(ldb.GetLastBackends())
            ldb.InsertLastBackend("C:\a.accdb")
            ldb.InsertLastBackend("C:\b.accdb")
            ' Inserting a path again moves it to the front without duplicating it.
            ldb.InsertLastBackend("C:\a.accdb")
            Assert.Equal({"C:\a.accdb", "C:\b.accdb"}, ldb.GetLastBackends())
        End Using
    End Sub

    <Fact>
    Public Sub ABackendChosenFromDiskStaysWhenTheRecentListIsFilled()
        Using ldb As New LocalDb(_local)
            ldb.InsertLastBackend("C:\recent.accdb")
        End Using
        Using link As New LinkBackendDatabase()
            ' CreateControl builds the child controls, so the radio button can be found by name.
            link.CreateControl()
            DirectCast(link.Controls("RadioButtonFromDisk"), Windows.Forms.RadioButton).Checked = True
            ' The disk choice and its path are set before LocalDatabase. Setting LocalDatabase
            ' fills the recent list, and this must not replace the chosen path.
            link.BackendDatabase = "C:\chosen.accdb"
            link.LocalDatabase = _local
            Assert.Equal("C:\chosen.accdb", link.BackendDatabase)
        End Using
    End Sub
End Class
