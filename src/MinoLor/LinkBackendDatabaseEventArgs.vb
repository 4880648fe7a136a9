Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' The fixed class ID and ProgId identify this class to COM clients. Changing either breaks
''' clients that already registered it or create it by name.
''' </summary>
<ComClass("78A8F959-301F-4540-BD7A-ACE7A308A859")>
<ComVisible(True)>
<ProgId("MinoLor.LinkBackendDatabaseEventArgs")>
Public Class LinkBackendDatabaseEventArgs
    Inherits EventArgs

    Friend _message As String
    Friend _exception As Exception
    Friend _selectedBackend As String

    <ComRegisterFunction()>
    Public Shared Sub RegisterClass(key As String)
        ' Strip off HKEY_CLASSES_ROOT\ from the passed key as I don't need it 
        Dim sBuilder As New StringBuilder(key)
        ' Registration passes the key with its HKEY_CLASSES_ROOT\ prefix. OpenSubKey on
        ' ClassesRoot needs a path relative to that root, so the prefix must be removed first.
        sBuilder.Replace("HKEY_CLASSES_ROOT\", "")

        ' Open the key And write to the Registry 
        Dim regKey As RegistryKey
        ' Opened writable. If the key is absent this returns Nothing, and the next call
        ' throws.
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

    ''' <summary>
    ''' Runs when the assembly is unregistered. The False arguments let deletion pass silently
    ''' when a subkey is already gone.
    ''' </summary>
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

    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property

    Public ReadOnly Property SelectedBackend As String
        Get
            Return _selectedBackend
        End Get
    End Property

    ''' <summary>
    ''' Each overload sets only its own fields, so the other properties stay Nothing.
    ''' </summary>
    Sub New(message As String)
        Me._message = message
    End Sub

    Sub New(message As String, exception As Exception)
        Me._message = message
        Me._exception = exception
    End Sub

    Sub New(message As String, selectedBackend As String)
        Me._message = message
        Me._selectedBackend = selectedBackend
    End Sub

End Class
