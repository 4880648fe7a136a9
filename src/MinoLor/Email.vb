Imports Microsoft.Win32
Imports System.Text
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' CreateObject finds the class through the ProgId. Existing registrations refer to this GUID, so
''' changing it breaks them.
''' </summary>
<ComClass("F9D5586B-62AA-4116-9940-EED160A5D31C"), ComVisible(True), ProgId("MinoLor.EMail")>
Public Class email

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
    End Sub

    <ComRegisterFunction()> _
    Public Shared Sub RegisterClass(ByVal key As String)
        ' Strip off HKEY_CLASSES_ROOT\ from the passed key as I don't need it
        Dim sb As StringBuilder = New StringBuilder(key)
        ' The registration tool passes the full key path, and ClassesRoot.OpenSubKey needs it
        ' relative to that hive.
        sb.Replace("HKEY_CLASSES_ROOT\", "")

        ' Open the CLSID\{guid} key for write access
        Dim regKey1 As RegistryKey = Registry.ClassesRoot.OpenSubKey(sb.ToString(), True)

        ' And create the 'Control' key - this allows it to show up in the ActiveX control container 
        regKey1.CreateSubKey("Control").Close()

        ' Next create the CodeBase entry - needed if not string named and GACced.
        Dim regKey2 As RegistryKey = regKey1.OpenSubKey("InprocServer32", True)

        regKey2.SetValue("CodeBase", Assembly.GetExecutingAssembly().CodeBase)

        ' Child keys are closed before the parent key they were opened from.
        regKey2.Close()
        regKey1.Close()

    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterClass(ByVal key As String)
        ' Again, strip off HKEY_CLASSES_ROOT\ from the passed key as I don't need it
        Dim sb As StringBuilder = New StringBuilder(key)
        sb.Replace("HKEY_CLASSES_ROOT\", "")

        ' Open HKCR\CLSID\{guid} for write access
        Dim writekey As RegistryKey = Registry.ClassesRoot.OpenSubKey(sb.ToString(), True)

        ' Delete the 'Control' key, but don't throw an exception if it does not exist
        writekey.DeleteSubKey("Control", False)

        ' Next open up InprocServer32
        Dim subkey As RegistryKey = writekey.OpenSubKey("InprocServer32", True)


        ' And delete the CodeBase value, again not throwing if missing 
        subkey.DeleteValue("CodeBase", False)
        subkey.Close()

        ' Finally close the main key
        writekey.Close()

    End Sub

    Public Sub SendMail()

    End Sub

End Class
