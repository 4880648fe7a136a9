Option Compare Text

Imports System.Text
Imports System.Reflection
Imports MinoLor.Data
Imports MinoLor.Data.Local
Imports MinoLor.Data.Frontend
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports MinoLor.MobileToWeb

''' <summary>
'''     Stellt Funktion zur Schlüsselerzeugung und Validierung bereit
''' </summary>
''' <remarks></remarks>
<ComClass("3BE52329-85C2-4594-B7FA-E55D0400385B")>
<ComVisible(True)>
<ProgId("MinoLor.Licence")>
Public Class Licence

    ''' <summary>
    ''' Name of the text file that the older methods and ResetQuararexKey keep in the same folder as
    ''' the frontend database. It holds one line, the key encrypted with this machine's serial
    ''' number.
    ''' </summary>
    Public Const STRLICENCEFILENAME As String = "quararexLizenz.txt"

    Public ReadOnly Property INTLENGTHLICENCEKEY As Integer = 25
    Public ReadOnly Property INTLENGTHLICENCEKEY_PART1 As Integer = 6
    Public ReadOnly Property INTLENGTHLICENCEKEY_PART2 As Integer = 4
    Public ReadOnly Property INTLENGTHLICENCEKEY_PART3 As Integer = 5
    Public ReadOnly Property INTLENGTHLICENCEKEY_PART4 As Integer = 7
    Public lngWorkMaxCount As Long
    Public lngCompanyMaxCount As Long
    Public lngArtistMaxCount As Long

    ''' <summary>
    ''' COM registration hook. It receives the class's registry path, strips the HKEY_CLASSES_ROOT\
    ''' prefix because OpenSubKey on ClassesRoot expects a relative path, adds a Control subkey and
    ''' writes the assembly's CodeBase under InprocServer32. The class key must already exist when
    ''' this runs, because the returned RegistryKey is used without a check.
    ''' </summary>
    <ComRegisterFunction>
    Public Shared Sub RegisterClass(key As String)
        Dim sb As New StringBuilder(key)
        sb.Replace("HKEY_CLASSES_ROOT\", "")
        Dim k As RegistryKey = Registry.ClassesRoot.OpenSubKey(sb.ToString, True)
        k.CreateSubKey("Control").Close()

        Dim ctrl As RegistryKey = k.OpenSubKey("InprocServer32", True)

        ctrl.SetValue("CodeBase", [Assembly].GetExecutingAssembly().CodeBase)
        ctrl.Close()
        k.Close()
    End Sub

    ''' <summary>
    ''' COM unregistration hook. Passing False to DeleteSubKey means a missing subkey raises no
    ''' exception.
    ''' </summary>
    <ComUnregisterFunction>
    Public Shared Sub UnregisterClass(key As String)
        Dim sb As New StringBuilder(key)
        sb.Replace("HKEY_CLASSES_ROOT\", "")
        Dim k As RegistryKey = Registry.ClassesRoot.OpenSubKey(sb.ToString, True)
        k.DeleteSubKey("Control", False)
        k.OpenSubKey("InprocServer32", True)
        k.DeleteSubKey("CodeBase", False)

        k.Close()
    End Sub

    ''' <summary>
    '''     Überprüft, ob das angegebene Modul für diese Quararexkey gültig ist
    ''' </summary>
    ''' <param name="intModule"></param>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsValidModule(intModule As Integer, strQuararexKey As String) As Boolean
        ' Module numbers are bit flags (1, 2, 4 … 128). The key's module sum is decoded and tested
        ' bit by bit. For example, a sum of 10 (binary 1010) contains modules 2 and 8 but not 4.
        IsValidModule = ObjektInObjektSumme(GetModulesFromQuararexKey(strQuararexKey), intModule)
    End Function

    ''' <summary>
    '''     liefert eine Liste der verfügbaren Module
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValidModulesText(strQuararexKey As String) As String
        ' The string is built by appending each enabled module's translated name followed by " *
        ' ", in ascending flag order from 1 to 128.
        Dim strValidModules As String = ""

        If IsValidModule(1, strQuararexKey) Then _
            strValidModules = TranslationHelper.Translate("Benutzerverwaltung * ")
        If IsValidModule(2, strQuararexKey) Then _
            strValidModules = strValidModules & TranslationHelper.Translate("Hängungen * ")
        If IsValidModule(4, strQuararexKey) Then _
            strValidModules = strValidModules & TranslationHelper.Translate("Aktenkoffer * ")
        If IsValidModule(8, strQuararexKey) Then _
            strValidModules = strValidModules & TranslationHelper.Translate("Vorgangsliste * ")
        If IsValidModule(16, strQuararexKey) Then _
            strValidModules = strValidModules & TranslationHelper.Translate("Office-Reporter * ")
        If IsValidModule(32, strQuararexKey) Then _
            strValidModules = strValidModules & TranslationHelper.Translate("Import-/Exportmodul * ")
        If IsValidModule(64, strQuararexKey) Then _
            strValidModules = strValidModules & TranslationHelper.Translate("WebVerleger * ")
        If IsValidModule(128, strQuararexKey) Then _
            strValidModules = strValidModules & TranslationHelper.Translate("QR-Codes * ")

        ' An empty string means no flag from 1 to 128 matched, including when the decoded module
        ' sum is 0.
        If strValidModules = "" Then
            strValidModules = TranslationHelper.Translate("keine Zusatzmodule freigeschaltet")
        Else
            ' Drops the trailing " * " separator, which is three characters. For example,
            ' "Benutzerverwaltung * Hängungen * " becomes "Benutzerverwaltung * Hängungen". This
            ' only works if the translation keeps that suffix.
            strValidModules = Left(strValidModules, Len(strValidModules) - 3)
        End If

        GetValidModulesText = strValidModules
    End Function

    Public Function IsFolderEnabled(strQuararexKey As String) As Boolean
        ' Or does not short-circuit, so the key is decoded three times, and each decode also runs
        ' the expiry check. An expired key decodes to Demo and therefore never enables folders.
        IsFolderEnabled = (GetEditionFromQuararexKey(strQuararexKey) = Enumerations.QuararexEdition.Collector) _
                          Or (GetEditionFromQuararexKey(strQuararexKey) = Enumerations.QuararexEdition.Archive) _
                          Or (GetEditionFromQuararexKey(strQuararexKey) = Enumerations.QuararexEdition.ArtistPlus)
    End Function

    Public Function GetQuararexEdition(strQuararexKey As String) As Enumerations.QuararexEdition
        GetQuararexEdition = GetEditionFromQuararexKey(strQuararexKey)
    End Function

    Public Function GetQuararexEditionText(strQuararexKey As String) As String
        ' Edition bytes 0 to 4 each have their own text. Any other value, such as one produced by
        ' decoding with the wrong serial number, is shown as the demo text.
        Select Case GetEditionFromQuararexKey(strQuararexKey)
            Case 0
                GetQuararexEditionText = TranslationHelper.Translate("Demoversion")
            Case 1
                GetQuararexEditionText = TranslationHelper.Translate("Künstler Mini")
            Case 2
                GetQuararexEditionText = TranslationHelper.Translate("Künstler")
            Case 3
                GetQuararexEditionText = TranslationHelper.Translate("Sammler")
            Case 4
                GetQuararexEditionText = TranslationHelper.Translate("Archiv")
            Case Else
                GetQuararexEditionText = TranslationHelper.Translate("Demoversion")
        End Select
    End Function

    ''' <summary>
    ''' Older storage path. It writes the encrypted key to the licence text file, overwriting it
    ''' because of OpenMode.Output, and stores the plain key in the frontend database. Any exception
    ''' from either step is caught and discarded, so the caller sees no failure.
    ''' </summary>
    Public Sub SetQuararexKey_old(strQuararexKey As String, frontendDb As String)
        Dim strLicenceFileName As String
        strLicenceFileName = My.Computer.FileSystem.CombinePath(System.IO.Path.GetDirectoryName(frontendDb), Licence.STRLICENCEFILENAME)

        'Verschlüsselung des Keys
        Dim strQuararexKeyEncrypt As String
        strQuararexKeyEncrypt = Encryption.EncryptString2(strQuararexKey, GetQuararexSerialNumber())

        Try
            Dim intFreeFile As Short
            intFreeFile = FreeFile()
            FileOpen(intFreeFile, strLicenceFileName, OpenMode.Output)
            Print(intFreeFile, strQuararexKeyEncrypt)
            FileClose(intFreeFile)

            'speicher Quararex Key auch in Frontend
            Using manager As DataManager = New DataManager(frontendDb)
                manager.SetOptionQuararex("Licence", strQuararexKey)
            End Using

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Setzt Quararex licence key
    ''' </summary>
    ''' <param name="strQuararexKey">licence key, that should be set</param>
    ''' <param name="frontendDb">path to frontend database</param>
    ''' <param name="localDb">path to loacl database</param>
    ''' <returns>Encrypted licence key to save to settings</returns>
    Public Function SetQuararexKey(strQuararexKey As String, frontendDb As String, localDb As String) As String

        ' The encrypted form goes to the local database. The returned value is the GUID-prefixed
        ' key for real keys, or the input unchanged for "0---", "0" and empty input.
        Dim strQuararexKeyEncrypt As String
        Dim result As String = strQuararexKey

        ' "0---" is encrypted with the literal "0---" instead of the machine serial number, so it
        ' can be decrypted on any machine. GetQuararexKey recognises it by encrypting "0---" again
        ' and comparing, which requires EncryptString2 to give the same output for the same input.
        If strQuararexKey = "0---" Then
            strQuararexKeyEncrypt = Encryption.EncryptString2(strQuararexKey, "0---")
        ElseIf strQuararexKey = "0" OrElse String.IsNullOrEmpty(strQuararexKey) Then
            ' "0" and empty input are both stored as an encrypted empty string under this
            ' machine's serial number.
            strQuararexKeyEncrypt = Encryption.EncryptString2("", GetQuararexSerialNumber())
        Else
            ' CreateGUID returns 36 characters. GetQuararexKey and GetQuararexKeyGUID depend on
            ' that fixed length to split the stored value back into GUID and key.
            result = CreateGUID() + strQuararexKey
            strQuararexKeyEncrypt = Encryption.EncryptString2(result, GetQuararexSerialNumber())
        End If

        Using ld As LocalDb = New LocalDb(localDb)
            Try
                ' The exception is rethrown unchanged. The Using block still disposes the LocalDb
                ' before it propagates, and the frontend write below is skipped.
                ld.SetSettingValue("LicenceKey", strQuararexKeyEncrypt)
            Catch ex As Exception
                Throw
            End Try

        End Using

        'speicher Quararex Key ersetzt nicht die Verschlüsselung!! auch in Frontend nur noch unverschlüsselt speichern, falls Versionsnummer unbekannt ist
        Using manager As DataManager = New DataManager(frontendDb)
            ' The frontend always receives the key as passed in: unencrypted and without the GUID
            ' prefix.
            manager.SetOptionQuararex("Licence", strQuararexKey)
        End Using
        Return result

    End Function

    ''' <summary>
    ''' Resets the licence file to an encrypted "0" and the frontend option to "0". Unlike
    ''' SetQuararexKey_old, nothing is caught here, so file or database errors reach the caller.
    ''' </summary>
    Public Sub ResetQuararexKey(frontendDb As String)
        Dim strLicenceFileName As String
        strLicenceFileName = My.Computer.FileSystem.CombinePath(System.IO.Path.GetDirectoryName(frontendDb), Licence.STRLICENCEFILENAME)

        Dim strQuararexKeyEncrypt As String
        strQuararexKeyEncrypt = Encryption.EncryptString2("0", GetQuararexSerialNumber())

        Dim intFreeFile As Short
        intFreeFile = FreeFile()
        FileOpen(intFreeFile, strLicenceFileName, OpenMode.Output)
        Print(intFreeFile, strQuararexKeyEncrypt)
        FileClose(intFreeFile)

        'speicher Quararex Key auch in Frontend
        Using manager As DataManager = New DataManager(frontendDb)
            manager.SetOptionQuararex("Licence", "0")
        End Using
    End Sub


    ''' <summary>
    ''' Older read path that uses the licence text file instead of the local database.
    ''' </summary>
    Public Function GetQuararexKey_old(frontendDb As String) As String

        Dim strDirectoryFrontend As String
        Dim strLicenceFileName As String
        Dim strQuararexKeyEncrypt As String
        Dim strQuararexKeyTransferred As String


        strDirectoryFrontend = System.IO.Path.GetDirectoryName(frontendDb)
        strLicenceFileName = My.Computer.FileSystem.CombinePath(strDirectoryFrontend, Licence.STRLICENCEFILENAME)

        ' When no file exists, one is created with an encrypted "0" and the frontend option is set
        ' to "0", so the next call takes the read path.
        If Not IO.File.Exists(strLicenceFileName) Then
            'noch keinen Licencekey in Datei gespeichert
            'Verschlüsselung eines fiktiven Keys
            strQuararexKeyEncrypt = Encryption.EncryptString2("0", GetQuararexSerialNumber())

            Using stmWriter As New System.IO.StreamWriter(strLicenceFileName, False)
                stmWriter.Write(strQuararexKeyEncrypt)
            End Using

            GetQuararexKey_old = "0"

            Using manager As DataManager = New DataManager(frontendDb)
                manager.SetOptionQuararex("Licence", "0")
            End Using
            Exit Function
        End If

        Dim intFreeFile As Short
        intFreeFile = FreeFile()
        ' LineInput reads only the first line, which matches the single line written by the
        ' writers above.
        FileOpen(intFreeFile, strLicenceFileName, OpenMode.Binary)

        strQuararexKeyEncrypt = LineInput(intFreeFile)
        FileClose(intFreeFile)

        If Not String.IsNullOrEmpty(strQuararexKeyEncrypt) Then
            'Entschlüsselung des Keys
            strQuararexKeyTransferred = Encryption.DecryptString2(strQuararexKeyEncrypt, GetQuararexSerialNumber())
            If strQuararexKeyTransferred <> "0" Then
                GetQuararexKey_old = strQuararexKeyTransferred
            Else
                ' The numeric 0 is converted implicitly to the string "0", so callers get the same
                ' value as in the missing-file case.
                GetQuararexKey_old = 0
            End If

        Else
            GetQuararexKey_old = 0
        End If
    End Function

    ''' <summary>
    ''' Use that property, every time you want to backup app settings
    ''' </summary>
    ''' <param name="localDb"></param>
    ''' <returns></returns>
    Public Function GetQuararexKeyEncrypted(localDb As String) As String
        ' Returns the stored encrypted key exactly as saved, so it can be backed up and used as
        ' the account lookup value on the server. If nothing is stored yet, an encrypted "0" is
        ' created and saved first, so every later call returns the same non-empty string.
        Dim result As String
        Using ld As LocalDb = New LocalDb(localDb)
            result = ld.GetLicenceKey()
            If String.IsNullOrEmpty(result) Then
                ' No licence key set yet
                result = Encryption.EncryptString2("0", GetQuararexSerialNumber())
                ld.SetSettingValue("LicenceKey", result)
            End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Gibt den Quararex Key zurück
    ''' </summary>
    ''' <remarks>Function, that sould be used after importing licence key</remarks>
    ''' <param name="frontendDb">path to frontend database</param>
    ''' <param name="localDb">path to local database</param>
    ''' <returns>licence key</returns>
    Public Function GetQuararexKey(frontendDb As String, localDb As String) As String

        ' Reads and decrypts the key from the local database. Keys stored without a GUID are
        ' migrated on the way, and the key is returned without its GUID prefix.
        Dim strQuararexKeyTransferred As String
        Dim strQuararexKey As String
        Dim strQuararexKeyEncrypt As String

        Using ld As LocalDb = New LocalDb(localDb)
            strQuararexKeyEncrypt = ld.GetLicenceKey()
            ' First use on a machine: an encrypted "0" is saved, so the decryption below always
            ' has input.
            If String.IsNullOrEmpty(strQuararexKeyEncrypt) Then
                strQuararexKeyEncrypt = Encryption.EncryptString2("0", GetQuararexSerialNumber())
                ld.SetSettingValue("LicenceKey", strQuararexKeyEncrypt)
            End If

        End Using

        'Entschlüsselung des Keys
        If (strQuararexKeyEncrypt = Encryption.EncryptString2("0---", "0---")) Then
            ' Reached when the stored text equals a fresh encryption of "0---" under the literal
            ' "0---" key. That value is machine independent, so it must not be decrypted with the
            ' serial number. The = comparison here is case-insensitive under Option Compare Text.
            strQuararexKeyTransferred = Encryption.DecryptString2(strQuararexKeyEncrypt, "0---")
        Else
            strQuararexKeyTransferred = Encryption.DecryptString2(strQuararexKeyEncrypt, GetQuararexSerialNumber())
        End If

        ' A decrypted value of 36 characters or fewer cannot contain a GUID. It is re-saved
        ' through SetQuararexKey, which also rewrites the frontend option and returns the
        ' GUID-prefixed value. For example, a 25-character key becomes 61 characters and is stored
        ' back.
        If Not strQuararexKeyTransferred.Equals("0") AndAlso Not strQuararexKeyTransferred.Equals("0---") _
            AndAlso strQuararexKeyTransferred.Length <= 36 Then
            'zu kurz, um eine Guid zu beinhalten
            'SetQuararexKey stellt dem Key eine Guid voran
            strQuararexKeyTransferred = SetQuararexKey(strQuararexKeyTransferred, frontendDb, localDb)
        End If

        ' Equals is an ordinal comparison and is not affected by Option Compare Text. Every value
        ' other than "0" and "0---" is expected to carry the 36-character GUID at this point, so
        ' the prefix is cut off here.
        If Not strQuararexKeyTransferred.Equals("0") AndAlso Not strQuararexKeyTransferred.Equals("0---") Then
            'entferne Guid
            strQuararexKey = strQuararexKeyTransferred.Substring(36, strQuararexKeyTransferred.Length - 36)
        Else
            strQuararexKey = strQuararexKeyTransferred
        End If

        GetQuararexKey = strQuararexKey
        Return GetQuararexKey

    End Function

    ''' <summary>
    ''' Returns the GUID prefix of the stored key, or an empty string when the stored value is "0",
    ''' "0---" or 36 characters or fewer. Unlike GetQuararexKey, it does not migrate short keys.
    ''' </summary>
    Public Function GetQuararexKeyGUID(localDb As String) As String
        GetQuararexKeyGUID = String.Empty
        Dim strQuararexKeyTransferred As String
        Dim strQuararexKeyEncrypt As String

        Using ld As LocalDb = New LocalDb(localDb)
            strQuararexKeyEncrypt = ld.GetLicenceKey()
            If String.IsNullOrEmpty(strQuararexKeyEncrypt) Then
                strQuararexKeyEncrypt = Encryption.EncryptString2("0", GetQuararexSerialNumber())
                ld.SetSettingValue("LicenceKey", strQuararexKeyEncrypt)

            End If

        End Using

        'Entschlüsselung des Keys
        If (strQuararexKeyEncrypt = Encryption.EncryptString2("0---", "0---")) Then
            ' Same check for the machine-independent "0---" value as in GetQuararexKey.
            strQuararexKeyTransferred = Encryption.DecryptString2(strQuararexKeyEncrypt, "0---")
        Else
            strQuararexKeyTransferred = Encryption.DecryptString2(strQuararexKeyEncrypt, GetQuararexSerialNumber())
        End If

        'nur Keys, die lang genug sind, um eine Guid zu beinhalten
        If Not strQuararexKeyTransferred.Equals("0") AndAlso Not strQuararexKeyTransferred.Equals("0---") _
            AndAlso strQuararexKeyTransferred.Length > 36 Then
            ' The first 36 characters are the GUID that SetQuararexKey put in front of the key.
            GetQuararexKeyGUID = strQuararexKeyTransferred.Substring(0, 36)
        End If
    End Function

    ''' <summary>
    '''     Überprüft, ob Quararex-Key übergeben wurde
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns>True bei übergebenen Quararex-Key, False bei Fehlerhaften</returns>
    ''' <remarks>Bei Fehlerhaften wird der Fehler-String übergeben</remarks>
    Public Function IsValidQuararexKey(strQuararexKey As String, Optional ByRef strMessage As String = "") As Boolean

        ' Any key starting with "0", including "0" and "0---", is accepted without further checks,
        ' and strMessage is left unchanged.
        If Left(strQuararexKey, 1) = "0" Then
            IsValidQuararexKey = True
        Else
            If (Len(strQuararexKey) <> INTLENGTHLICENCEKEY) _
            And (Len(strQuararexKey) <> INTLENGTHLICENCEKEY + 1) _
            And (Len(strQuararexKey) <> INTLENGTHLICENCEKEY + 2) _
            And (Len(strQuararexKey) <> INTLENGTHLICENCEKEY + 3) _
            And (Len(strQuararexKey) <> INTLENGTHLICENCEKEY + 4) _
            And (strQuararexKey <> "0") Then
                ' A key that does not start with "0" must be between INTLENGTHLICENCEKEY and
                ' INTLENGTHLICENCEKEY + 4 characters long, that is 25 to 29. This is checked
                ' before any decoding.
                strMessage = TranslationHelper.Translate(
                    "Der Lizenzschlüssel hat ein ungültiges Format! Sollten Sie zwischenzeitlich Ihre Hardware gewechselt haben, wenden Sie sich an uns, um einen neuen Lizenzschlüssel zu erhalten!")
                IsValidQuararexKey = False
            ElseIf GetQuararexEdition(strQuararexKey) = Enumerations.QuararexEdition.Demo Then 'Demoversion && Seriennummer egal
                ' GetQuararexEdition returns Demo for expired keys and for keys whose edition
                ' cannot be decoded. Such keys pass validation here without the serial-number
                ' check.
                IsValidQuararexKey = True
            ElseIf GetSerialNumberFromQuararexKey(strQuararexKey) <> GetQuararexSerialNumber() Then 'Test auf richtige SN
                strMessage =
                    TranslationHelper.Translate(
                        "Der Lizenzschlüssel ist ungültig, da die ermittelte Seriennummer nicht mit der angezeigten Seriennummer übereinstimmt! Sollten Sie zwischenzeitlich Ihre Hardware gewechselt haben, wenden Sie sich bitte an uns, um einen neuen Lizenzschlüssel zu erhalten!")
                ' The serial number encoded in the key's second segment must equal the value
                ' derived from this machine's volume serial number. Only this branch and the next
                ' one set the message.
                IsValidQuararexKey = False
            Else
                strMessage = TranslationHelper.Translate("OK")
                IsValidQuararexKey = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Überprüft, ob Demo-Version
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns>True bei Demo-Version, False bei Vollversion</returns>
    ''' <remarks></remarks>
    Public Function IsDemoMode(strQuararexKey As String) As Boolean
        Dim strQuararexKeyTemp As String
        Dim strMessage As String = ""
        strQuararexKeyTemp = strQuararexKey

        ' And does not short-circuit, so both calls run. Keys starting with "0" and expired keys
        ' count as demo mode.
        IsDemoMode = IsValidQuararexKey(strQuararexKeyTemp, strMessage) And
                        (GetQuararexEdition(strQuararexKey) = Enumerations.QuararexEdition.Demo)
    End Function

    ''' <summary>
    ''' Überprüft, ob Permanent-Lizenz
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns>True bei Permanent-Lizenz, False bei alten Lizenz-Typ</returns>
    ''' <remarks></remarks>
    Public Function IsPermanentLicence(strQuararexKey As String) As Boolean
        ' The first segment decodes to an integer. A decimal form that starts with "2" marks a
        ' licence that never expires, whose update limit is stored in that same number instead.
        IsPermanentLicence = Left(GetVersionIntervalFromQuararexKey(strQuararexKey), 1) = "2"
    End Function

    Public Function IsUpdatePermitted(strQuararexKey As String) As Boolean

        Dim strVersionInterval As String = GetVersionIntervalFromQuararexKey(strQuararexKey)

        ' A leading "1" means the old licence type, whose update right follows the expiry date in
        ' the last segment. A leading "2" means the new type. Anything else, such as "0" decoding
        ' to 0, permits no updates.
        If Left(strVersionInterval, 1) = "1" Then
            'ALT LICENCE: Update-Berechtigung nach Ablaufdatum prüfen
            IsUpdatePermitted = (Not IsDemoMode(strQuararexKey)) AndAlso Not QuararexLicenceHasExpired(strQuararexKey)
        ElseIf Left(strVersionInterval, 1) = "2" Then
            'NEW LICENCE: Update-Berechtigung nach Ablaufdatum prüfen
            If IsDemoMode(strQuararexKey) Then
                ' Demo keys never get updates.
                IsUpdatePermitted = False
            Else
                Dim datExpirationDate As Date

                ' The interval's decimal digits are read as 2YYMMDD. For example, hex "2259DF"
                ' gives 2251231, which becomes "31.12.25". CDate parses this with the current
                ' culture, so the day.month.year order must suit it.
                datExpirationDate =
                    CDate(
                        Right(strVersionInterval, 2) & "." & Mid(strVersionInterval, 4, 2) & "." &
                        Mid(strVersionInterval, 2, 2))
                ' The comparison is strict, so updates are allowed until the day before the
                ' encoded date.
                IsUpdatePermitted = (Today < datExpirationDate)
            End If
        Else
            IsUpdatePermitted = False
        End If
    End Function

    Public Function GetUpdateExpirationDateFromKey(strQuararexKey As String) As Date
        Dim strVersionInterval As String = GetVersionIntervalFromQuararexKey(strQuararexKey)
        ' nur für neuen Lizenztyp, sonst updates_freigegeben_bis
        If Left(strVersionInterval, 1) = "2" Then
            ' Same 2YYMMDD decoding as in IsUpdatePermitted.
            GetUpdateExpirationDateFromKey =
                CDate(
                    Right(strVersionInterval, 2) & "." & Mid(strVersionInterval, 4, 2) & "." &
                    Mid(strVersionInterval, 2, 2))
        Else
            ' Old-type and "0" keys fall back to the licence expiry date. For "0" that is
            ' yesterday.
            GetUpdateExpirationDateFromKey = GetExpirationDateFromQuararexKey(strQuararexKey)
        End If
    End Function

    ''' <summary>
    '''     ermittelt die Seriennummer aus der Seriennummer des Laufwerks
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetQuararexSerialNumber() As Integer

        ' Square root of the absolute volume serial number, rounded to the nearest integer by
        ' CInt. For example, a volume serial number of 1000000 gives 1000. All key segments that
        ' depend on the machine use this value.
        GetQuararexSerialNumber = CInt(Math.Sqrt(Math.Abs(modVolumeInfo.GetVolumeSerialNumber)))

    End Function

    ''' <summary>
    ''' Erzeugt Quararex-Key
    ''' </summary>
    ''' <param name="lngQuararexSerialNumber"></param>
    ''' <param name="bytEdition"></param>
    ''' <param name="lngModule"></param>
    ''' <param name="lngExpirationDate"></param>
    ''' <param name="lngVersionInterval"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateQuararexKey(lngQuararexSerialNumber As Integer,
        bytEdition As Byte, lngModule As Integer, lngExpirationDate As Integer, lngVersionInterval As Integer) As String

        ' Builds four hyphen-separated hex segments: version interval, serial number, edition plus
        ' modules, and expiry multiplied by the serial's digit sum. Each segment replaces one hex
        ' letter with another (E→P, B→W, E→I, E→J), and each decoder below reverses exactly its
        ' segment's replacement.
        Dim strVerInt, strSN, strM, strEx As String

        strVerInt = Hex(lngVersionInterval)
        strVerInt = Replace(strVerInt, "E", "P", 1, -1, CompareMethod.Text)

        strSN = Hex(lngQuararexSerialNumber)
        strSN = Replace(strSN, "B", "W", 1, -1, CompareMethod.Text)
        ' Eight decimal digits are converted to hex: three digits of DigitSum × 10 − edition,
        ' followed by five digits of modules × 10. For serial 1000 (digit sum 1), edition 2 and
        ' modules 10, this gives "00800100", which becomes hex C3564.
        strM = Hex(Format(DigitSum(lngQuararexSerialNumber) * 10 - bytEdition, "000") & Format(lngModule * 10, "00000"))
        strM = Replace(strM, "E", "I", 1, -1, CompareMethod.Text)

        ' The expiry is an integer that the decoder reads as yyyyMMdd. Multiplying it by the digit
        ' sum ties it to the serial number, because decoding divides by this machine's digit sum.
        strEx = Hex(lngExpirationDate * DigitSum(lngQuararexSerialNumber))
        strEx = Replace(strEx, "E", "J", 1, -1, CompareMethod.Text)

        CreateQuararexKey = strVerInt & "-" & strSN & "-" & strM & "-" & strEx

    End Function

    ''' <summary>
    ''' gibt die Seriennummer des Quararex-Keys zurück
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSerialNumberFromQuararexKey(strQuararexKey As String) As Integer
        ' If an error occurs under On Error Resume Next, the assignment is skipped and the result
        ' stays 0. Such a key never matches a machine serial number, unless the derived serial
        ' number is itself 0.
        GetSerialNumberFromQuararexKey = 0
        Dim intPos As Integer

        If strQuararexKey = "0" Then
            GetSerialNumberFromQuararexKey = 0

        Else
            On Error Resume Next
            ' wegschneiden von Versionsinterval
            intPos = InStr(strQuararexKey, "-")
            ' Removes everything up to and including the first "-", which drops the
            ' version-interval segment.
            strQuararexKey = Right(strQuararexKey, Len(strQuararexKey) - intPos)
            ' Seriennummer ermitteln
            intPos = InStr(strQuararexKey, "-")
            ' Takes the text before the next "-", restores B from W and parses it as hex. For
            ' example, "3E8" gives 1000.
            GetSerialNumberFromQuararexKey = CInt(CLng("&H" & Replace(Left(strQuararexKey, intPos - 1),
                                                                     "W", "B", 1, -1, CompareMethod.Text)))
            On Error GoTo 0
        End If
    End Function

    ''' <summary>
    ''' gibt das Ablaufdatum des Quararex-Keys zurück
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetExpirationDateFromQuararexKey(strQuararexKey As String) As Date
        If strQuararexKey = "0" Then
            ' The key "0" expires yesterday, so QuararexLicenceHasExpired reports it as expired.
            GetExpirationDateFromQuararexKey = DateAdd(DateInterval.Day, -1, Date.Today)

        Else
            Try
                Dim strQuararexDate As String
                ' Old-type keys carry their date in the last segment. Keys of the permanent type
                ' get Date.MaxValue.
                If Not IsPermanentLicence(strQuararexKey) Then
                    Dim intPos As Integer
                    ' The position modTools.LetztesSymbol reports for "-" marks where the expiry
                    ' segment begins.
                    intPos = modTools.LetztesSymbol(strQuararexKey, "-")
                    ' Restores E from J, parses the hex and divides by this machine's digit sum.
                    ' "/" produces a Double, so a key built for a different serial number usually
                    ' gives a fraction. CDate then fails, and the Catch returns yesterday.
                    strQuararexDate = CStr(CLng("&H" & Replace(Right(strQuararexKey, Len(strQuararexKey) - intPos), "J", "E") _
                                               ) / DigitSum(GetQuararexSerialNumber()))

                    ' The quotient is read as yyyyMMdd. For example, "20251231" becomes
                    ' "31.12.2025".
                    GetExpirationDateFromQuararexKey = CDate(Right(strQuararexDate, 2) & "." & Mid(strQuararexDate, 5, 2) _
                                                            & "." & Left(strQuararexDate, 4))
                Else 'Permanent-Lizenz
                    GetExpirationDateFromQuararexKey = Date.MaxValue
                End If

            Catch
                GetExpirationDateFromQuararexKey = Date.Today.AddDays(-1)
            End Try
        End If
    End Function

    ''' <summary>
    ''' gibt die Quararex-Edition aus Quararex-Key zurück
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEditionFromQuararexKey(strQuararexKey As String) As Byte
        'Prüfung auf ABgelaufene DemoVersion

        GetEditionFromQuararexKey = Enumerations.QuararexEdition.Demo
        ' Or does not short-circuit, so the expiry check also runs for "0" and for keys starting
        ' with "0". Each of these three cases gives Demo.
        If strQuararexKey = "0" Or QuararexLicenceHasExpired(strQuararexKey) Or Left(strQuararexKey, 1) = "0" Then
            GetEditionFromQuararexKey = Enumerations.QuararexEdition.Demo
        Else
            Dim intPos As Integer
            Dim strEdi As String

            ' Decoding errors skip the failing assignment. The result then keeps the Demo value
            ' set above, and a CByte overflow on a negative or too-large result has the same
            ' effect.
            On Error Resume Next
            intPos = modTools.LetztesSymbol(strQuararexKey, "-")
            ' Cuts off the last segment, the expiry, so the search that follows finds the
            ' edition/modules segment.
            strQuararexKey = Left(strQuararexKey, intPos - 1)
            intPos = modTools.LetztesSymbol(strQuararexKey, "-")
            ' Padding to eight digits restores the leading zeros lost by the hex round trip. For
            ' example, C3564 gives 800100, which is padded to "00800100".
            strEdi = Format(
                CLng("&H" & Replace(Right(strQuararexKey, Len(strQuararexKey) - intPos), "I", "E")), "00000000")

            strEdi = Left(strEdi, 3)

            strEdi = CStr(CLng(strEdi))
            ' The edition is DigitSum × 10 minus the first three digits. With serial 1000: 1 × 10
            ' − 8 = 2.
            strEdi = CStr(DigitSum(GetQuararexSerialNumber()) * 10 - CLng(strEdi))
            GetEditionFromQuararexKey = CByte(strEdi)
            On Error GoTo 0
        End If
    End Function

    ''' <summary>
    ''' gibt die Quararex-Edition aus der übergebenen Seriennummer zurück
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEditionFromQuararexKey(strQuararexKey As String, lngQuararexSerialNumber As Integer) As Byte
        'Prüfung auf ABgelaufene DemoVersion

        GetEditionFromQuararexKey = 0
        ' Same decoding, but with a supplied serial number instead of this machine's, and without
        ' the leading-"0" check. The expiry check still divides by this machine's digit sum.
        If strQuararexKey = "0" Or QuararexLicenceHasExpired(strQuararexKey) Then
            GetEditionFromQuararexKey = 0
        Else
            Dim intPos As Integer
            Dim strEdi As String

            On Error Resume Next
            intPos = modTools.LetztesSymbol(strQuararexKey, "-")
            strQuararexKey = Left(strQuararexKey, intPos - 1)
            intPos = modTools.LetztesSymbol(strQuararexKey, "-")
            strEdi = Format(CLng("&H" & Replace(Right(strQuararexKey, Len(strQuararexKey) - intPos), "I", "E")), "00000000")

            strEdi = Left(strEdi, 3)

            strEdi = CStr(CLng(strEdi))
            strEdi = CStr(DigitSum(lngQuararexSerialNumber) * 10 - CLng(strEdi))
            GetEditionFromQuararexKey = CByte(strEdi)
            On Error GoTo 0
        End If
    End Function

    ''' <summary>
    ''' gibt die Modulsumme aus dem Quararex-Key zurück
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModulesFromQuararexKey(strQuararexKey As String) As Integer
        ' Uses the same segment as the edition decoder. Only the last five decimal digits are
        ' used, divided by 10.
        GetModulesFromQuararexKey = 0
        Dim intPos As Integer

        If strQuararexKey = "0" Then
            GetModulesFromQuararexKey = 0
        Else
            On Error Resume Next
            intPos = modTools.LetztesSymbol(strQuararexKey, "-")
            strQuararexKey = Left(strQuararexKey, intPos - 1)
            intPos = modTools.LetztesSymbol(strQuararexKey, "-")
            ' For example, hex C3564 gives 800100, whose last five digits "00100" give 100 / 10 =
            ' 10. Decoding errors leave 0, which enables no module.
            GetModulesFromQuararexKey =
                CInt(
                    CLng(
                        Right(
                            CStr(
                                CLng(
                                "&H" &
                                    Replace(Right(strQuararexKey, Len(strQuararexKey) - intPos), "I",
                                            "E"))), 5)) / 10)
            On Error GoTo 0
        End If
    End Function


    ''' <summary>
    ''' gibt den Versionszeitraum des Quararex-Keys zurück
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetVersionIntervalFromQuararexKey(strQuararexKey As String) As Integer
        ' Callers must pass "0" or text containing "-". Otherwise InStr returns 0, Left receives
        ' −1 and throws, and there is no error handling here.
        If strQuararexKey = "0" Then
            GetVersionIntervalFromQuararexKey = 0
        Else
            Dim intPos As Integer
            intPos = InStr(strQuararexKey, "-")
            ' Restores E from P and parses the first segment as hex. "0---" gives 0.
            GetVersionIntervalFromQuararexKey = CInt(CLng("&H" & Replace(Left(strQuararexKey, intPos - 1), "P", "E")))

        End If
    End Function

    ''' <summary>
    ''' überprüft, wann die Quararex-Lizenz abläuft
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QuararexLicenceHasExpired(strQuararexKey As String) As Boolean
        ' Permanent keys never expire. Other keys expire only once today is strictly after their
        ' date, so the expiry day itself is still valid.
        If (IsPermanentLicence(strQuararexKey)) Then
            QuararexLicenceHasExpired = False
        Else
            If Today > GetExpirationDateFromQuararexKey(strQuararexKey) Then
                QuararexLicenceHasExpired = True
            Else
                QuararexLicenceHasExpired = False
            End If
        End If
    End Function

    ''' <summary>
    ''' überprüft, in wievielen Tagen die Quararex-Lizenz abläuft
    ''' </summary>
    ''' <param name="strQuararexKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QuararexLicenceExpirationDays(strQuararexKey As String) As Integer
        ' Negative once the key has expired. For "0" it is −1, and for permanent keys it is the
        ' number of days until Date.MaxValue.
        QuararexLicenceExpirationDays =
            DateDiff("d", Date.Today, GetExpirationDateFromQuararexKey(strQuararexKey))
    End Function

    ''' <summary>
    ''' überprüft, ob intObjekt in intObjektSumme enthalten ist
    ''' </summary>
    ''' <param name="intObjekt">
    ''' Wert oder Potenz von 2: 1 bis 128
    ''' </param>
    ''' <param name="intObjektSumme"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObjektInObjektSumme(intObjektSumme As Integer, intObjekt As Integer) As Boolean
        ' Tests whether every set bit of intObjekt is also set in intObjektSumme, by comparing
        ' binary digit strings from modTools.Dec2Bin.
        Dim bln As Boolean
        Dim binSumme, bin As String
        Dim i As Integer
        bln = False

        'Transformation in Binärwert
        binSumme = modTools.Dec2Bin(intObjektSumme)
        bin = modTools.Dec2Bin(intObjekt)

        ' Die Summe muss größer sein, als das Teilobjekt.
        If Len(modTools.Dec2Bin(intObjekt)) <= Len(modTools.Dec2Bin(intObjektSumme)) Then
            ' When the part has no more binary digits than the sum, it is assumed to be contained
            ' until a mismatch is found. A longer part is never contained.
            bln = True
            ' Das Teilobjekt wird das gleiche Format wie die
            ' Sume erhalten. (z.B. 1000 110110110110 1010101)
            bin = bin.PadLeft(binSumme.Length, "0"c)
            ' in von rechts nach links durchlaufenden Schleife
            ' wird jede binäre Stelle überprüft.
            For i = 1 To Len(bin)
                ' Ist in der Summe an gleicher Stelle nicht das
                ' gleiche Merkmal vorhanden, wird die Funktion
                ' auf false gesetzt.
                If Mid(bin, i, 1) = 1 Then
                    ' Padded on the left, each position lines up with the same bit in the sum. For
                    ' sum 10 ("1010"), part 4 becomes "0100", and position 2 is 0 in the sum, so
                    ' the result is False.
                    If Not (Mid(binSumme, i, 1) = 1) Then
                        bln = False
                        Exit For
                    End If
                End If
            Next
        End If

        ObjektInObjektSumme = bln
    End Function

    ''' <summary>
    ''' Adds the decimal digits. For example, 1234 gives 10. The value must not be negative, because
    ''' CInt of "-" would fail. The function variable starts at 0.
    ''' </summary>
    Public Function DigitSum(lngValue As Integer) As Integer
        Dim lngLoop As Integer
        Dim strValue As String
        strValue = CStr(lngValue)

        For lngLoop = 1 To Len(strValue)
            DigitSum = DigitSum + CInt(Mid(strValue, lngLoop, 1))
        Next lngLoop
    End Function

    Public Function CreateGUID() As String

        ' The default GUID format has 36 characters including hyphens, which is the length the
        ' key-storage methods split on.
        Return System.Guid.NewGuid().ToString()

    End Function

    ''' <summary>
    ''' Manage registration on the server
    ''' </summary>
    Public Sub CheckRegisterLicence(localDb As String)

        'Manage registration on the server
        If modTools.CheckForAppServiceConnection() Then

            ' May create and save an encrypted "0" if no key is stored yet. Its result is the
            ' value the server uses to look up accounts.
            Dim localLicenceKey As String = GetQuararexKeyEncrypted(localDb)
            ' Blocks on the task. Exceptions from the lookup arrive wrapped in an
            ' AggregateException, unlike in the Await-based version below.
            Dim account As Quararex.Azure.Account = Quararex.Azure.AccountManager.DefaultManager.GetAccountFromKeyAsync(localLicenceKey).Result
            If Not account Is Nothing Then
                TraceHelper.WriteTrace("Account already registered.", 0)
                Return
            End If
            TraceHelper.WriteTrace("Account not registered yet.", 0)
            ' Registers only when no account was found, so repeated calls do not create duplicates
            ' for the same encrypted key.
            RegisterLicenceAsync(localDb).Wait()
        End If
    End Sub


    ''' <summary>
    ''' Checks if the User Licence key is marked as blacklisted
    ''' </summary>
    ''' <param name="localDb"></param>
    ''' <returns></returns>
    Public Function IsBlacklisted(localDb As String) As Boolean
        ' Returns the cached flag when the app service cannot be reached. Otherwise the server
        ' account decides, and the cache is updated.
        Dim ld As New LocalDb(localDb)
        Try
            Dim result As Boolean = ld.GetLicenceKeyBlacklisted()
            If Not modTools.CheckForAppServiceConnection() Then Return result

            Dim localLicenceKey As String = GetQuararexKeyEncrypted(localDb)
            Dim account As Quararex.Azure.Account = Quararex.Azure.AccountManager.DefaultManager.GetAccountFromKeyAsync(localLicenceKey).Result
            If Not account Is Nothing Then
                ld.SetSettingValue("LicenceKeyBlacklisted", If(account.Blacklist, "1", "0"))
                Return account.Blacklist
            End If
            ' A key with no account on the server counts as blacklisted, and the cached flag is
            ' left unchanged.
            Return True

        Catch ex As Exception
            Throw
        Finally
            ' Disposes the LocalDb on every path, including the early returns and the rethrow.
            ld.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same flow as CheckRegisterLicence, but awaited instead of blocking.
    ''' </summary>
    Public Async Function CheckRegisterLicenceAsync(localDb As String) As System.Threading.Tasks.Task
        'Manage registration on the server
        If modTools.CheckForAppServiceConnection() Then

            Dim localLicenceKey As String = GetQuararexKeyEncrypted(localDb)
            Dim account As Quararex.Azure.Account = Await Quararex.Azure.AccountManager.DefaultManager.GetAccountFromKeyAsync(localLicenceKey)
            If Not account Is Nothing Then
                TraceHelper.WriteTrace("Account already registered.", 0)
                Return
            End If
            TraceHelper.WriteTrace("Account not registered yet.", 0)
            Await RegisterLicenceAsync(localDb)
        End If
    End Function

    Private Async Function RegisterLicenceAsync(localDb As String) As System.Threading.Tasks.Task

        ' The account stores the encrypted key, as stored in the local database, together with the
        ' machine serial number as CloudUserKey.
        Dim localUserKey As String = GetQuararexKeyEncrypted(localDb)
        Dim serialNumber As Integer = GetQuararexSerialNumber()

        Await Quararex.Azure.AccountManager.DefaultManager.SaveTaskAsync(New Quararex.Azure.Account With {.QuararexWvKey = localUserKey, .CloudUserKey = serialNumber})
    End Function

    ''' <summary>
    ''' Checks if the User Licence key is marked as blacklisted
    ''' </summary>
    ''' <param name="localDb"></param>
    ''' <returns></returns>
    Public Async Function IsBlacklistedAsync(localDb As String) As Task(Of Boolean)
        ' Same flow as IsBlacklisted with an awaited lookup. The LocalDb stays open across the
        ' await until the Finally block disposes it.
        Dim ld As New LocalDb(localDb)
        Try
            Dim result As Boolean = ld.GetLicenceKeyBlacklisted()
            If Not modTools.CheckForAppServiceConnection() Then Return result

            Dim localLicenceKey As String = GetQuararexKeyEncrypted(localDb)
            Dim account As Quararex.Azure.Account = Await Quararex.Azure.AccountManager.DefaultManager.GetAccountFromKeyAsync(localLicenceKey)
            If Not account Is Nothing Then
                ld.SetSettingValue("LicenceKeyBlacklisted", If(account.Blacklist, "1", "0"))
                Return account.Blacklist
            End If
            Return True

        Catch ex As Exception
            Throw
        Finally
            ld.Dispose()
        End Try

    End Function
End Class
