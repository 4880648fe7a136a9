Imports System.Net
Imports Microsoft.WindowsAzure.MobileServices
Imports Quararex.Azure

Public Class RegistrationTests
    Private ReadOnly _local As String = MakeDb(Path.Combine(NewFolder(), "quararexlocal.accdb"), "local")
    Private ReadOnly _licence As New Licence()

    Public Sub New()
        ' Each test instance points the client's store at a new folder.
        MobileServiceClient.StoreRoot = NewFolder()
    End Sub

    ''' <summary>Runs the action while a page answers at the app service address (App.config).</summary>
    Private Sub WithAppService(action As Action)
        Using listener As New HttpListener()
            ' The listener answers exactly one request with 200, because no further
            ' BeginGetContext is made. It closes when the action returns.
            listener.Prefixes.Add("http://127.0.0.1:18765/")
            listener.Start()
            listener.BeginGetContext(Sub(result)
                                         Dim context = listener.EndGetContext(result)
                                         context.Response.StatusCode = 200
                                         context.Response.Close()
                                     End Sub, Nothing)
            action()
        End Using
    End Sub

    <Fact>
    Public Sub UnknownKeyIsRegisteredAndItsBlacklistFlagIsStored()
        ' The first check registers the key. The account is found by the encrypted key, and its
        ' CloudUserKey is the serial as text.
        WithAppService(Sub() _licence.CheckRegisterLicence(_local))
        Dim key = _licence.GetQuararexKeyEncrypted(_local)
        Dim account = AccountManager.DefaultManager.GetAccountFromKeyAsync(key).Result
        Assert.Equal(CStr(_licence.GetQuararexSerialNumber()), account.CloudUserKey)

        WithAppService(Sub() Assert.False(_licence.IsBlacklisted(_local)))
        account.Blacklist = True
        AccountManager.DefaultManager.SaveTaskAsync(account).Wait()
        ' The check against the service stores the flag "1" in the local settings.
        WithAppService(Sub() Assert.True(_licence.IsBlacklistedAsync(_local).Result))
        Assert.Equal("1", New Data.Local.LocalDb(_local).GetSettingValue("LicenceKeyBlacklisted"))

        ' Without the app service the stored flag answers.
        Assert.True(_licence.IsBlacklisted(_local))
        ' Exactly one account exists, so repeated checks do not register the key again.
        Assert.Single(AccountManager.DefaultManager.GetAllAccountsAsync().Result)
    End Sub

    <Fact>
    Public Async Function RegistrationWaitsForTheAppService() As Task
        ' With nothing answering at the address, registration creates no account, and the
        ' blacklist check reads False from the fresh local database.
        Await _licence.CheckRegisterLicenceAsync(_local)
        Assert.Empty(Await AccountManager.DefaultManager.GetAllAccountsAsync())
        Assert.False(Await _licence.IsBlacklistedAsync(_local))
    End Function
End Class
