Option Explicit On
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' The fixed class ID and ProgId identify this class to COM clients. Changing either breaks
''' existing registrations and late-bound creation by name.
''' </summary>
<ComClass("BF8D0942-0D9F-4900-9A79-638C193A0A0C")>
<ComVisible(True)>
<ProgId("MinoLor.Utils")>
Public Class Utils
    <ComRegisterFunction()>
    Public Shared Sub RegisterClass(key As String)
        ' Strip off HKEY_CLASSES_ROOT\ from the passed key as I don't need it 
        Dim sBuilder As New StringBuilder(key)
        ' Registration passes the key with its HKEY_CLASSES_ROOT\ prefix, but OpenSubKey on
        ' ClassesRoot needs a relative path.
        sBuilder.Replace("HKEY_CLASSES_ROOT\", "")

        ' Open the key And write to the Registry 
        Dim regKey As RegistryKey
        regKey = Registry.ClassesRoot.OpenSubKey(sBuilder.ToString(), True)

        ' Add Control Key so an Instance Of VB6 Is Not Created 
        regKey.CreateSubKey("Control").Close()

        ' Open Inproc Server Subkey 
        Dim inprocServerKey As RegistryKey = regKey.OpenSubKey("InprocServer32", True)

        ' Add the CodeBase Entry for the Current Build 
        inprocServerKey.SetValue("CodeBase", Reflection.Assembly.GetExecutingAssembly().CodeBase)

        ' Close the registry keys now that the values have been inserted. 
        inprocServerKey.Close()
        regKey.Close()
    End Sub

    <ComUnregisterFunction()>
    Public Shared Sub UnregisterClass(key As String)
        ' Strip off HKEY_CLASSES_ROOT\ from the passed key as I don't need it 
        Dim stringBuilder As New StringBuilder(key)
        stringBuilder.Replace("HKEY_CLASSES_ROOT\", "")

        ' Open the key And write to the Registry 
        Dim regKey As RegistryKey
        regKey = Registry.ClassesRoot.OpenSubKey(stringBuilder.ToString(), True)

        ' Delete Control Key 
        regKey.DeleteSubKey("Control", False)

        ' Open Inproc Server Subkey 
        Dim inprocServerKey As RegistryKey
        inprocServerKey = regKey.OpenSubKey("InprocServer32", True)

        ' Delete the CodeBase value: Not needed 
        inprocServerKey.DeleteValue("CodeBase", False)

        ' Close the registry keys now that the values have been removed. 
        inprocServerKey.Close()
        regKey.Close()
    End Sub

    <DispId(1)>
    Public ReadOnly Property AssemblyVersion As String
        Get
            Return Assembly.GetExecutingAssembly().GetName().Version.ToString()
        End Get
    End Property

    <DispId(2)>
    Public Function GetAssemblyVersion() As String
        Return Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    <DispId(3)>
    Public Function GetAssemblyPath() As String
        ' CodeBase is a file URI with forward slashes, not a plain path. This is the same value
        ' written under InprocServer32 at registration.
        Return Assembly.GetExecutingAssembly().CodeBase
    End Function

End Class
