' Helper routines for string searching, Win32 path building, binary formatting, locating the
' Downloads folder and probing a web service. Native shell calls are declared at the top. They are
' used only by AppendFileName and GetDownloadsPath. The string helpers are independent, except
' that AppendFileName relies on RemNulls to trim the buffer PathAppend fills.
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Reflection
Imports System.IO
Imports System.Net.NetworkInformation

Public Module modTools
    Private Declare Function PathAppend Lib "shlwapi.dll" Alias "PathAppendA" (ByVal pszPath As String, ByVal pMore As String) As Long

    <DllImport("shell32.dll", CharSet:=CharSet.Auto)>
    Private Function SHGetKnownFolderPath(ByRef id As Guid, ByVal flags As Integer, ByVal token As IntPtr, ByRef path As IntPtr) As Integer
    End Function

    Private FolderDownloads As New Guid("374DE290-123F-4565-9164-39C4925E467B")

    ''' <summary>
    ''' Returns the 1-based position of the last match of Symbol, or 0 if there is none. For
    ''' example, "a.b.c" with "." finds 2, then 4, then nothing from position 5, so it returns 4.
    ''' </summary>
    Function LetztesSymbol(ByVal strText As String, ByVal Symbol As String) As Integer
        ' Liefert die Position eines einzelnen Zeichens
        ' bzw. eines Teilstrings vom Ende her
        ' vergleichbar zur InStr() Funktion in VBA
        Dim I As Integer
        Dim idx As Integer

        I = 1
        idx = 0
        Do While I <> 0
            ' vbTextCompare makes the search case-insensitive.
            I = InStr(I, strText, Symbol, vbTextCompare)
            If I <> 0 Then
                idx = I
                ' Restarting one past the hit lets overlapping matches count too.
                I = I + 1
            End If
        Loop
        LetztesSymbol = idx
    End Function

    Function RemNulls(ByVal sStr As String) As String
        ' Diese Funktion liefert den Text bis zum
        ' ersten Vorkommen eines Nullzeichens
        Dim nPos As Long

        nPos = InStr(1, sStr, vbNullChar, vbTextCompare)
        If nPos > 0 Then
            RemNulls = Left$(sStr, nPos - 1)
        Else
            RemNulls = sStr
        End If
    End Function

    Function AppendFileName(Path As String, Filename As String) As String
        ' The 100 null characters give PathAppend room to write the joined path into the buffer in
        ' place.
        Dim tmp As String = Path & New String(vbNullChar, 100)
        PathAppend(tmp, Filename)
        ' Trims the unused null padding left after the joined path.
        AppendFileName = RemNulls(tmp)
    End Function

    Public Function Dec2Bin(ByVal lDecValue As Long) As String

        ' A Do…Loop While body runs before the test, so an input of 0 still yields "0".
        Do
            ' Builds the digits right to left by prepending each remainder. For example, 5 gives
            ' "1", then "01", then "101".
            Dec2Bin = lDecValue Mod 2 & Dec2Bin
            lDecValue = lDecValue \ 2
        Loop While lDecValue
    End Function

    Public Function GetDownloadsPath() As String
        Dim pathPtr As IntPtr

        If (Environment.OSVersion.Version.Major >= 6) Then ' Vista or higher
            If (SHGetKnownFolderPath(FolderDownloads, 0, IntPtr.Zero, pathPtr) = 0) Then
                Dim retStr As String = Marshal.PtrToStringUni(pathPtr)
                ' The string was allocated by the shell, so it is freed with the COM allocator
                ' after it has been copied.
                Marshal.FreeCoTaskMem(pathPtr)
                Return retStr
            End If
        End If

        ' The fallback is the parent of the Documents folder plus "Downloads".
        Return Path.Combine(Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.Personal)), "Downloads")
    End Function

    Public Function CheckForAppServiceConnection() As Boolean
        Try
            If NetworkInterface.GetIsNetworkAvailable Then
                Using client As WebClient = New WebClient()

                    ' Uses the AppServiceUrl setting when present, otherwise the built-in address.
                    ' Success means only that the stream opened.
                    Using stream As Stream = client.OpenRead(If(System.Configuration.ConfigurationManager.AppSettings("AppServiceUrl"), "https://appservice.example/"))
                        Return True
                    End Using
                End Using
            Else
                Return False
            End If
        Catch ex As WebException

            Return False
        End Try
    End Function
End Module
