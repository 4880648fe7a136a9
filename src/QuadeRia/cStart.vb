''' <summary>
''' Finds the Access install on this machine for one or more wanted versions, given as a
''' semicolon-separated list, by reading the registry through My.Computer.Registry. PfadErmitteln
''' first checks that the .accdb extension is registered. It then tries each version in list order
''' and returns the default value of the first Access.Application.&lt;version&gt; open command key
''' it finds. When none is found, it returns 0 and shows a German message listing the accepted
''' versions, worded by whether .accdb was registered at all.
''' </summary>
Public Class cStart
  Private Enum RegKey
    HKEY_CLASSES_ROOT = &H80000000
    HKEY_CURRENT_USER = &H80000001
    HKEY_LOCAL_MACHINE = &H80000002
    HKEY_USERS = &H80000003
    HKEY_PERFORMANCE_DATA = &H80000004
    HKEY_CURRENT_CONFIG = &H80000005
    HKEY_DYN_DATA = &H80000006
  End Enum
  Private Const KEY_QUERY_VALUE = &H1
  Private Const KEY_SET_VALUE = &H2
  Private Const KEY_CREATE_SUB_KEY = &H4
  Private Const KEY_ENUMERATE_SUB_KEYS = &H8
  Private Const KEY_NOTIFY = &H10
  Private Const KEY_CREATE_LINK = &H20
  Private Const KEY_READ = &H19
  Private Const KEY_ALL_ACCESS = &H3F
  Private Const ERROR_SUCCESS = 0&
  Private Const REG_SZ = 1
  Private Const REG_DWORD = 4
  Private Const REG_OPTION_NON_VOLATILE = 0
  Private Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Long, ByVal lpSubKey As String, ByVal ulOptions As Long, ByVal samDesired As Long, ByVal phkResult As Long) As Long
  Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Long) As Long
  Private Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal lpReserved As Long, ByVal lpType As Long, ByVal lpData As Byte(), ByVal lpcbData As Integer) As Long
  Private Declare Function RegFlushKey Lib "advapi32.dll" (ByVal hKey As Long) As Long
  Private Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal Reserved As Long, ByVal ByValdwType As Long, ByVal lpData As Long, ByVal cbData As Long) As Long
  Private Declare Function RegSetValueEx_Str Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal Reserved As Long, ByVal dwType As Long, ByVal lpData As String, ByVal cbData As Long) As Long
  Private Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Long, ByVal lpSubKey As String) As Long
  Private Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Long, ByVal lpValueName As String) As Long
  Private Declare Function RegEnumKey Lib "advapi32.dll" Alias "RegEnumKeyA" (ByVal hKey As Long, ByVal dwIndex As Long, ByVal lpName As String, ByVal cbName As Long) As Long

  ''' <summary>
  ''' Without an As clause the result is Object: the open command string on success, or the Integer
  ''' 0 otherwise.
  ''' </summary>
  Public Shared Function PfadErmitteln(ByVal strVersion As String)
    Dim bolFound_Root As Boolean
    Dim bolFound_Version As Boolean
    Dim strKey As String
    Dim lngPos As Integer
    Dim c As String = String.Empty
    Dim tmp
    Dim unVersions
    ' "9;10" becomes ("9","10"); a string without ';' gives a one-element array, so a single
    ' version is tried the same way.
    unVersions = Split(strVersion, ";")

    'Zunächst im Rootkey suchen
    bolFound_Version = False
    PfadErmitteln = 0
    Try
      ' Passing Nothing as the value name reads the key's default value, and GetValue returns
      ' Nothing when the key does not exist; a read error is also treated as not found.
      tmp = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\.accdb", Nothing, Nothing)
      If Not tmp Is Nothing Then bolFound_Root = True
    Catch
    End Try
    If bolFound_Root = True Then
      ' The first listed version that is installed wins, so for "11;10" with both present, the
      ' version 11 command is returned.
      For lngPos = 0 To UBound(unVersions)
        tmp = "Access.Application." & unVersions(lngPos)
        Try
          Dim tmp2 = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" & tmp & "\shell\Open\command", Nothing, Nothing)
          If Not tmp2 Is Nothing Then
            bolFound_Version = True
            PfadErmitteln = tmp2
            Exit For
          End If
        Catch

        End Try
      Next
    End If
    If bolFound_Version = False Then
      PfadErmitteln = 0
      ' InStr returns a position, and any nonzero position counts as True, so this branch runs
      ' whenever the list contains a ';'.
      If InStr(strVersion, ";") Then
        'Liste mit lesbaren Versionen erstellen
        'ACHTUNG: Muss immer dann angepasst werden, wenn eine neue Access-Version hinzu kommt.
        For lngPos = 0 To UBound(unVersions)
          If Not c = "" Then c = c & vbNewLine

          ' Each string element is converted to a number for these Cases, so "10" matches Case 10
          ' and "12" falls to Case Else; a non-numeric entry cannot be converted and throws here.
          Select Case unVersions(lngPos)
            Case 8
              c = c & "8 - MSAccess 97"
            Case 9
              c = c & "9 - MSAccess 2000"
            Case 10
              c = c & "10 - MSAccess XP"
            Case 11
              c = c & "11 - MSAccess 2003"
            Case Else
              c = c & "MSAccess, Version " & unVersions(lngPos)
          End Select
        Next
        c = "Für diese Anwendung können folgende Access-Versionen eingesetzt werden:" & vbNewLine & c
      Else
        c = "Für diese Anwendung wird die Access-Version " & strVersion & " benötigt."
      End If

      ' This tells "Access is registered but no wanted version was found" apart from "no .accdb
      ' registration at all", which decides the message text.
      If bolFound_Root = True Then
        MsgBox(c & vbNewLine & vbNewLine & _
               "Auf Ihrem System wurde keine entsprechende Version gefunden." & vbNewLine & vbNewLine & _
               "Eine passende Runtime-Version von Access stellt Ihnen jalnelin während des quararex-Setups zur Verfügung.", vbInformation)
      Else
        MsgBox(c & vbNewLine & _
               "Auf Ihrem System wurde keine Installation von Access gefunden. Eine passende Runtime-Version von Access stellt Ihnen jalnelin während des quararex-Setups zur Verfügung.", vbInformation)
      End If
    End If
  End Function
End Class
