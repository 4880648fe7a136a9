' Obtains a volume serial number for a drive, either through WMI for a given letter or through
' GetVolumeInformation for a path. The parameterless GetVolumeSerialNumber chains the steps:
' GetFirstFixedDrive picks a letter, ":\" is appended, and GetVolumeInfo queries the native API.
' Option Compare Text makes the string comparisons in this module case-insensitive.
Option Compare Text

Imports System.Management
Imports System.ComponentModel
Imports System.Text
Imports System.IO

Public Module modVolumeInfo

    Private Declare Auto Function GetVolumeInformation Lib "kernel32.dll" _
    (ByVal RootPathName As String, _
    ByVal VolumeNameBuffer As StringBuilder, _
    ByVal VolumeNameSize As Integer, _
    ByRef VolumeSerialNumber As Integer, _
    ByRef MaximumComponentLength As Integer, _
    ByRef FileSystemFlags As Integer, _
    ByVal FileSystemNameBuffer As StringBuilder, _
    ByVal FileSystemNameSize As Integer) _
    As Integer

    Public Function GetFirstFixedDrive() As String
        GetFirstFixedDrive = ""
        Dim FS, D, C
        ' Late-bound FileSystemObject; drivetype 2 is its fixed-disk type. It returns the bare
        ' letter without a colon, or an empty string if no fixed drive exists.
        FS = CreateObject("Scripting.filesystemobject")
        C = FS.Drives
        For Each D In C
            If D.drivetype = 2 Then
                GetFirstFixedDrive = D.driveletter
                Exit For
            End If
        Next

    End Function

    Public Function GetVolumeSerialNumber(ByVal DriveLetter As String) As Integer

        GetVolumeSerialNumber = 0
        ' DriveLetter must be a single character found in the uppercase alphabet string, otherwise
        ' the result is 0.
        If "ABCDEFGHIJKLMNOPQRSTUVWXYZ".IndexOf(DriveLetter) = -1 OrElse DriveLetter.Length <> 1 Then Return 0
        Dim objDisk As New ManagementObject("Win32_LogicalDisk.DeviceID=""" & DriveLetter & ":""")
        Dim objProperty As PropertyData
        For Each objProperty In objDisk.Properties
            ' Because of Option Compare Text, this comparison ignores case. WMI gives the serial
            ' as a hexadecimal string.
            If (objProperty.Name = "VolumeSerialNumber") Then
                ' Parses the hexadecimal text into a signed value. For example, "1A2B3C4D" gives
                ' 439041101, and values from "80000000" upward come out negative.
                GetVolumeSerialNumber = Convert.ToInt32(CStr(objProperty.Value), 16)
                Exit For
            End If
        Next

    End Function

    Public Sub GetVolumeInfo(ByVal FolderPath As String, _
    ByRef VolumeName As String, _
    ByRef VolumeSerialNumber As Integer, _
    ByRef MaxComponentLength As Integer, _
    ByRef FileSystemFlags As Integer, _
    ByRef FileSystemName As String)

        ' GetVolumeInformation needs a root ending in a backslash, so "C:" becomes "C:\".
        Dim sRootPath As String = Path.GetPathRoot(FolderPath)
        If Not sRootPath.EndsWith("\") Then
            sRootPath += "\"
        End If

        Dim sbVolName As New StringBuilder(261)
        Dim sbFileSysName As New StringBuilder(261)
        Dim serNum As Integer
        If (GetVolumeInformation(sRootPath, sbVolName, sbVolName.Capacity, _
        serNum, MaxComponentLength, FileSystemFlags, sbFileSysName, _
        sbFileSysName.Capacity) = 0) Then

            ' A zero return means failure; the Win32 error code from the call is rethrown.
            Throw New Win32Exception(Err.LastDllError)
        End If

        VolumeName = sbVolName.ToString

        FileSystemName = sbFileSysName.ToString

        Dim hiWord As Integer = serNum \ &H10000  ' &H10000 = 0x10000 =65536

        Dim loWord As Integer = serNum - (hiWord * &H10000L)

        ' The raw serial is returned as a signed Integer, so high serials appear negative.
        VolumeSerialNumber = serNum
    End Sub

    Public Function GetVolumeSerialNumber() As Integer
        Dim D As String
        ' Turns the letter into a root such as "C:\" for GetVolumeInfo.
        D = GetFirstFixedDrive() & ":\"
        Dim VolName As String = String.Empty
        Dim SerialNumber As Integer
        Dim FileSystemFlags As UInteger
        Dim FileSystemName As String = String.Empty
        Dim MaxComponentLength As UInteger
        GetVolumeInfo(D, VolName, SerialNumber, MaxComponentLength, FileSystemFlags, FileSystemName)

        Return SerialNumber

    End Function

End Module
