Imports MinoLor.Data.Local

Public Class LicenceTests
    Implements IDisposable
    ' A key for serial number 123456 (not this machine's): a permanent licence with updates until
    ' 31.12.2029, edition 3 (Sammler) with module 16. How a machine reads its edition depends on its serial.
    Private Const PermanentKey As String = "22F61F-1E240-13BDC00-1969B45B"
    Private ReadOnly _licence As New Licence()
    ''' <summary>
    ''' Field initializers run before the constructor body, so this keeps the culture from before
    ''' de-DE. Dispose restores it after each test.
    ''' </summary>
    Private ReadOnly _culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    ' The program runs in German (My.Settings.Language), and the key's dates are read that way.
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = _culture
    End Sub

    ''' <summary>
    ''' A key of the edition as this machine reads it, but for another serial number. Its parts are
    ''' padded with zeros to the lengths of PermanentKey's, so that the key's length is the same on every machine.
    ''' </summary>
    Private Function KeyForAnotherSerial(versionInterval As String, Optional edition As Integer = 3) As String
        ' For this machine's serial, the edition part is the digit sum × 10 − edition, as three
        ' digits, followed by "00160", then written in hex. The serial part is serial + 1 in hex.
        ' For serial 123456 and edition 3, the digit sum is 21, so 210 − 3 = 207 and "20700160" is
        ' 13BDC00 in hex. The serial part would be 1E241, since 123456 is 1E240. The padding keeps
        ' the parts at the lengths PermanentKey has.
        Dim serial = _licence.GetQuararexSerialNumber()
        Dim editionPart = Hex(CLng(Format(_licence.DigitSum(serial) * 10 - edition, "000") & "00160")).PadLeft(7, "0"c).Replace("E", "I")
        Return versionInterval & "-" & Hex(serial + 1).PadLeft(5, "0"c).Replace("B", "W") & "-" & editionPart & "-1969B45B"
    End Function

    <Fact>
    Public Sub KeyFormatAndSerialNumberAreChecked()
        Dim message As String = ""
        ' A key of the wrong shape fails and returns the German format message through the ByRef
        ' argument.
        Assert.False(_licence.IsValidQuararexKey("ABC-1", message))
        Assert.StartsWith("Der Lizenzschlüssel hat ein ungültiges Format!", message)
        ' Both "0" and "0---" count as valid keys, and "0" puts the program in demo mode.
        Assert.True(_licence.IsValidQuararexKey("0"))
        Assert.True(_licence.IsValidQuararexKey("0---"))
        Assert.True(_licence.IsDemoMode("0"))

        Dim otherSerialKey = KeyForAnotherSerial("22F61F")
        ' Read on this machine, the key still gives edition 3, but validation fails because its
        ' serial is not this machine's.
        Assert.Equal(CByte(3), _licence.GetEditionFromQuararexKey(otherSerialKey))
        Assert.False(_licence.IsValidQuararexKey(otherSerialKey, message))
        Assert.StartsWith("Der Lizenzschlüssel ist ungültig, da die ermittelte Seriennummer", message)
    End Sub

    <Fact>
    Public Sub SerialNumberIsStableAndPositive()
        Dim serial = _licence.GetQuararexSerialNumber()
        Assert.True(serial > 0)
        Assert.Equal(serial, _licence.GetQuararexSerialNumber())
        ' The serial is read back from the key's second part, where 1E240 in hex is 123456.
        Assert.Equal(123456, _licence.GetSerialNumberFromQuararexKey(PermanentKey))
    End Sub

    <Fact>
    Public Sub EditionModulesExpiryAndUpdateRightsAreReadFromTheKey()
        Assert.Equal("Demoversion", _licence.GetQuararexEditionText("0"))
        Assert.Equal(CByte(Enumerations.QuararexEdition.Demo), _licence.GetEditionFromQuararexKey("0"))
        ' With the serial 123456 given explicitly, the edition is read as it would be on that
        ' machine.
        Assert.Equal(CByte(Enumerations.QuararexEdition.Collector), _licence.GetEditionFromQuararexKey(PermanentKey, 123456))
        Assert.Equal(16, _licence.GetModulesFromQuararexKey(PermanentKey))
        Assert.Equal("Office-Reporter", _licence.GetValidModulesText(PermanentKey))
        Assert.Equal("keine Zusatzmodule freigeschaltet", _licence.GetValidModulesText("0"))
        Assert.True(_licence.IsValidModule(16, PermanentKey))
        ' The key unlocks module 16 only, so 32 is refused.
        Assert.False(_licence.IsValidModule(32, PermanentKey))

        Assert.True(_licence.IsPermanentLicence(PermanentKey))
        Assert.Equal(Date.MaxValue, _licence.GetExpirationDateFromQuararexKey(PermanentKey))
        Assert.False(_licence.QuararexLicenceHasExpired(PermanentKey))
        ' The demo key counts as expired and reports −1 days.
        Assert.True(_licence.QuararexLicenceHasExpired("0"))
        Assert.Equal(-1, _licence.QuararexLicenceExpirationDays("0"))

        Assert.Equal(#12/31/2029#, _licence.GetUpdateExpirationDateFromKey(PermanentKey))
        ' The same first part on another serial still allows updates. A different first part, or
        ' the demo edition, does not.
        Assert.True(_licence.IsUpdatePermitted(KeyForAnotherSerial("22F61F")))
        Assert.False(_licence.IsUpdatePermitted(KeyForAnotherSerial("219225")))
        Assert.False(_licence.IsUpdatePermitted(KeyForAnotherSerial("22F61F", Enumerations.QuararexEdition.Demo)))
        Assert.False(_licence.IsUpdatePermitted("0"))
    End Sub

    <Fact>
    Public Sub ModuleSumsAndDigitSums()
        ' The check is bit membership. 160 is 128 + 32, so 32 and 128 are in it and 64 is not, and
        ' 4 does not contain 8.
        Assert.True(_licence.ObjektInObjektSumme(160, 32))
        Assert.True(_licence.ObjektInObjektSumme(160, 128))
        Assert.False(_licence.ObjektInObjektSumme(160, 64))
        Assert.False(_licence.ObjektInObjektSumme(4, 8))
        ' 1+2+3+4+5+6 = 21, and the digit sum of 0 is 0.
        Assert.Equal(21, _licence.DigitSum(123456))
        Assert.Equal(0, _licence.DigitSum(0))
    End Sub

    <Fact>
    Public Sub KeyIsStoredAndReadBack()
        Dim folder = NewFolder()
        Dim frontend = MakeDb(Path.Combine(folder, "quararexwv.jalnelin"), "frontend")
        Dim local = MakeDb(Path.Combine(folder, "quararexlocal.accdb"), "local")

        ' With nothing stored, the key is "0" encrypted under this machine's serial, and there is
        ' no GUID yet.
        Dim encrypted = _licence.GetQuararexKeyEncrypted(local)
        Assert.Equal(Encryption.EncryptString2("0", _licence.GetQuararexSerialNumber()), encrypted)
        Assert.Equal("0", _licence.GetQuararexKey(frontend, local))
        Assert.Equal("", _licence.GetQuararexKeyGUID(local))

        ' The returned string ends with the key. Its first 36 characters, the length of a
        ' hyphenated GUID, are the GUID that is then read from the local database.
        Dim stored = _licence.SetQuararexKey(PermanentKey, frontend, local)
        Assert.EndsWith(PermanentKey, stored)
        Assert.Equal(PermanentKey, _licence.GetQuararexKey(frontend, local))
        Assert.Equal(stored.Substring(0, 36), _licence.GetQuararexKeyGUID(local))
        Assert.Equal(PermanentKey, New Data.Frontend.DataManager(frontend).LicenceKey)

        ' Setting another key replaces the stored one.
        _licence.SetQuararexKey("0---", frontend, local)
        Assert.Equal("0---", _licence.GetQuararexKey(frontend, local))

        ' Only the frontend is passed. The frontend key goes back to "0", and the licence file in
        ' the databases' folder holds "0" encrypted under the serial.
        _licence.ResetQuararexKey(frontend)
        Assert.Equal("0", New Data.Frontend.DataManager(frontend).LicenceKey)
        Assert.Equal(Encryption.EncryptString2("0", _licence.GetQuararexSerialNumber()),
                     File.ReadAllText(Path.Combine(folder, Licence.STRLICENCEFILENAME)).Trim())
    End Sub
End Class
