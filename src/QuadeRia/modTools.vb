Imports System.IO
Imports MinoLor.Data
Imports MinoLor.Data.Frontend

Module modTools


	Enum AccessVersion
		Access2003 = 11
		Access2007 = 12
		Access2010 = 14
		Access2013 = 15
		Access2016 = 16
	End Enum

  ''' <summary>
  ''' Follows the ProgID to its CLSID under HKLM, reads that class's LocalServer32 command line and
  ''' cuts it after the first occurrence of sEXE, e.g. for sEXE "x.exe" and the value "C:\dir\x.exe
  ''' /arg", Left keeps "C:\dir\x.exe".
  ''' </summary>
  Private Function GetOfficeAppPath(ByVal sProgId As String, _
    ByVal sEXE As String) As String

    ' Any failure on the way, such as a missing registry key, jumps to L0 and returns an empty
    ' string.
    On Error GoTo L0
    Dim i As Integer
    Dim regLM As Microsoft.Win32.RegistryKey
    Dim regKey As Microsoft.Win32.RegistryKey
    Dim sCLSID As String
    Dim sRet As String

    regLM = Microsoft.Win32.Registry.LocalMachine

    'get the c.l.s.i.d. from the progid
    regKey = regLM.OpenSubKey("Software\Classes\" & sProgId & "\CLSID")
    sCLSID = CStr(regKey.GetValue(""))
    regKey.Close()

    'get the path from the c.l.s.i.d.
    regKey = regLM.OpenSubKey("Software\Classes\CLSID\" & sCLSID & _
        "\LocalServer32")
    sRet = CStr(regKey.GetValue(""))
    regKey.Close()

    'dig out the exe's path name
    i = InStr(1, sRet, sEXE, vbTextCompare)
    sRet = Microsoft.VisualBasic.Left$(sRet, i + Len(sEXE) - 1)

    GetOfficeAppPath = Trim$(sRet)
    Exit Function

L0:
    GetOfficeAppPath = vbNullString
  End Function

	''' <summary>
	''' This and the other paths built from the executable's folder move with the installation
	''' directory.
	''' </summary>
	Public ReadOnly Property LocalBackendPath() As String
		Get
			Dim appPath = System.IO.Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath)
			Return My.Computer.FileSystem.CombinePath(appPath, "Backend")
		End Get
	End Property

	Public ReadOnly Property DefaultBackendDbFullPath() As String
		Get
			Dim appPath = System.IO.Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath)
			Return My.Computer.FileSystem.CombinePath(appPath, "Backend\quararexb.accdb")
		End Get
	End Property

    Public ReadOnly Property EmptyBackendDbFullPath() As String
        Get
            Dim appPath = System.IO.Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath)
            Return My.Computer.FileSystem.CombinePath(appPath, "EmptyBackend\quararexb.accdb")
        End Get
    End Property

    ''' <summary>
    ''' Unlike the others, this path lies under the common application data folder, in a subfolder
    ''' named after the application's company name.
    ''' </summary>
    Public ReadOnly Property LocalDbFullPath() As String
		Get
			Dim appPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
			Return My.Computer.FileSystem.CombinePath(appPath, Windows.Forms.Application.CompanyName + "\Quararex\quararexlocal.accdb")
		End Get
	End Property

	''' <summary>
	''' Holds the downloaded INI and the new frontend database that StartUpdate copies over the
	''' installed one.
	''' </summary>
	Public ReadOnly Property LocalUpdatePath() As String
		Get
			Return My.Computer.FileSystem.CombinePath(LocalBackendPath, "Update")
		End Get
	End Property

	Public ReadOnly Property LocalUpdateUnzippedPath() As String
		Get
			Return My.Computer.FileSystem.CombinePath(LocalUpdatePath, "unzipped")
		End Get
	End Property

	''' <summary>
	''' Taken from the configured frontend path, so the update copy must carry the installed file's
	''' name.
	''' </summary>
	Public ReadOnly Property FrontendDbName() As String
		Get
			Return System.IO.Path.GetFileName(My.Settings.FrontendDb)
		End Get
	End Property

	Public ReadOnly Property FrontendDbNameDefault() As String
		Get
			Return "quararexwv.jalnelin"
		End Get
	End Property

	Public ReadOnly Property CompactedFrontendDbNameDefault() As String
		Get
			Return "quararexwv-compacted.jalnelin"
		End Get
	End Property

	Public ReadOnly Property QuararexSetupExeName() As String
		Get
			Return "quararex_setup.exe"
		End Get
	End Property

	''' <summary>
	''' Does nothing when the source file is missing; otherwise overwrites the configured frontend
	''' database.
	''' </summary>
	Public Sub RestoreFrontendDb(fromDatabase As String)
		If My.Computer.FileSystem.FileExists(fromDatabase) Then
			My.Computer.FileSystem.CopyFile(fromDatabase, My.Settings.FrontendDb, True)
		End If
	End Sub

    ''' <summary>
    ''' Adds a listener that writes to a per-day file in a log folder under the base directory,
    ''' creating the folder first; each call adds one more listener.
    ''' </summary>
    Public Sub SetTracing()

        Dim appPath As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim logDir = "log"
        Dim logFileName = "quararex_" & Today.ToString("yyyyMMdd") & ".log"
        If Not My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.CombinePath(appPath, logDir)) Then
            My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.CombinePath(appPath, logDir))
        End If
        Dim logFile = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.CombinePath(appPath, logDir), logFileName)
        Trace.Listeners.Add(New TextWriterTraceListener(logFile, "quararexListener"))

        ' AutoFlush sends each trace line to the file immediately rather than on close.
        Trace.AutoFlush = True
    End Sub
  Public ReadOnly Property HyperlinkBasePath() As String
		Get
			Dim appPath = System.IO.Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath)
			Return My.Computer.FileSystem.CombinePath(appPath, "Backend\HyperlinkBase")
		End Get
	End Property


End Module
