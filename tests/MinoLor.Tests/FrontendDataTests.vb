Imports MinoLor.Data
Imports MinoLor.Data.Frontend
Imports Dao = Microsoft.Office.Interop.Access.Dao

Public Class FrontendDataTests
    ''' <summary>
    ''' Each test instance gets a fresh frontend and backend side by side in its own folder.
    ''' </summary>
    Private ReadOnly _folder As String = NewFolder()
    Private ReadOnly _frontend As String = MakeDb(Path.Combine(_folder, "quararexwv.jalnelin"), "frontend")
    Private ReadOnly _backend As String = MakeDb(Path.Combine(_folder, "quararexb.accdb"), "backend")

    <Fact>
    Public Sub OptionsAreReadAndWritten()
        Using dm As New DataManager(_frontend)
            ' The licence key starts as "0".
            Assert.Equal("0", dm.LicenceKey)
            dm.SetOptionQuararex("Licence", "0---")
            Assert.Equal("0---", dm.GetOptionQuararex("Licence"))
            ' Setting an option name that does not exist creates no row, so reading it back gives
            ' Nothing.
            dm.SetOptionQuararex("Missing", "x")
            Assert.Null(dm.GetOptionQuararex("Missing"))
            Assert.Equal("1.012", dm.GetVersion())
        End Using
        ' The constructor checks that the file exists and rejects a missing frontend with
        ' ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() New DataManager(Path.Combine(_folder, "missing.jalnelin")))
    End Sub

    <Fact>
    Public Sub LinkBackendRelinksTheLinkedTables()
        Using dm As New DataManager(_frontend)
            ' The links start out pointing at this fixed path, so the new backend is only reached
            ' after LinkBackend.
            Assert.Equal("C:\quararex\Backend\quararexb.accdb", dm.GetLinkedBackend())
            dm.LinkBackend(_backend)
            Assert.Equal(_backend, dm.GetLinkedBackend())
            ' A missing backend file is traced and leaves the links as they are.
            dm.LinkBackend(Path.Combine(_folder, "missing.accdb"))
            Assert.Equal(_backend, dm.GetLinkedBackend())
        End Using
        ' Reading z_tblVersionBE through the frontend returns the backend's version, which proves
        ' the linked tables now resolve to the real file.
        Assert.Equal("1.012", DataUtility.ExecuteSelect(_frontend, "SELECT Version FROM z_tblVersionBE").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub UpdateVersionRunsTheStepsLogsThemAndWritesTheNewVersion()
        ' The backend is moved back to 1.011 so that the version 1 update steps count as
        ' available.
        Scalar(_backend, "UPDATE z_tblVersionBE SET Version = ?", "1.011")
        Const insertStep = "INSERT INTO z_tblVersionUpdates (VersionID, ReihenfolgeID, DML, SQLAnweisung, ReconnectTabelle, Tabellenname) VALUES (?, ?, ?, ?, ?, ?)"
        ' The steps run in ReihenfolgeID order. Step 1 adds dtNew and relinks tblWork. Step 2
        ' targets a missing table and fails. Step 3 inserts a row that uses dtNew and so depends
        ' on step 1.
        Scalar(_frontend, insertStep, 1, 1, 0, "ALTER TABLE tblWork ADD COLUMN dtNew TEXT(50)", 1, "tblWork")
        Scalar(_frontend, insertStep, 1, 2, 0, "ALTER TABLE tblMissing ADD COLUMN x INT", 0, DBNull.Value)
        Scalar(_frontend, insertStep, 1, 3, 1, "INSERT INTO tblWork (dtTitle, dtNew) VALUES ('aus Update', 'neu')", 0, DBNull.Value)
        Using dm As New DataManager(_frontend)
            dm.LinkBackend(_backend)
            Assert.True(dm.BackendUpdateIsAvailable(_backend))
            ' The failing step is logged with the "BE-Update Fehler: " prefix rather than stopping
            ' the run. UpdateVersion still returns True and writes 1.012, so afterwards no update
            ' is available.
            Assert.True(dm.UpdateVersion(DataUtility.GetBackendVersion(_backend), _backend))
            Assert.False(dm.BackendUpdateIsAvailable(_backend))
        End Using
        Assert.Equal("1.012", DataUtility.GetBackendVersion(_backend))
        Assert.Equal("neu", Scalar(_backend, "SELECT dtNew FROM tblWork"))
        ' There is one log row per step, ordered by SortID, and each row records the old and new
        ' version.
        Dim log = DataUtility.ExecuteSelect(_frontend, "SELECT SortID, Message, OldVersion, NewVersion FROM tblUpdateLog ORDER BY SortID")
        Assert.Equal(3, log.Rows.Count)
        Assert.Equal("ok", log.Rows(0)("Message"))
        Assert.StartsWith("BE-Update Fehler: ", CStr(log.Rows(1)("Message")))
        Assert.Equal("ok", log.Rows(2)("Message"))
        Assert.Equal("1.011 1.012", log.Rows(0)("OldVersion") & " " & log.Rows(0)("NewVersion"))
    End Sub

    <Fact>
    Public Sub ReportDataIsCopiedOnce()
        Scalar(_frontend, "INSERT INTO z_tblReport1 (id, dtName) VALUES (?, ?)", 5, "Liste")
        ' Two field rows are inserted, for report 5 and report 1005.
        Scalar(_frontend, "INSERT INTO z_tblReportField1 (fiReport, dtQueryName, dtFieldName) VALUES (?, ?, ?), (?, ?, ?)", 5, "q", "f", 1005, "q", "g")
        Scalar(_frontend, "INSERT INTO z_tblPathToOfficeTemplate1 (dtObject, dtPath) VALUES (?, ?)", "rpt", "Vorlagen\rpt.docx")
        Using dm As New DataManager(_frontend)
            dm.LinkBackend(_backend)
            ' The second call must add nothing. The backend ends with one report 5, one field row
            ' and one template path.
            dm.UpdateReportData()
            dm.UpdateReportData()
        End Using
        Assert.Equal("Liste 1 rpt", Scalar(_backend, "SELECT (SELECT dtName FROM z_tblReport WHERE id = 5) || ' ' || (SELECT COUNT(*) FROM z_tblReportField) || ' ' || (SELECT dtObject FROM z_tblPathToOfficeTemplate)"))
    End Sub

    <Fact>
    Public Sub VersionDescriptionsFromAVersionOn()
        Using dm As New DataManager(_frontend)
            ' The descriptions listed are those of versions above the given one. Starting from the
            ' current 1.012 gives an empty string, and a non-numeric version raises
            ' ArgumentException.
            Assert.Equal("1.012: Werkverzeichnis aktualisiert", dm.GetBackendVersionDescriptionRange("1.011"))
            Assert.Equal("", dm.GetBackendVersionDescriptionRange("1.012"))
            Assert.Throws(Of ArgumentException)(Function() dm.GetBackendVersionDescriptionRange("eins"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingReportTemplatesAreRestoredFromTheirAttachments()
        ' The templates folder lies under the folder passed to RestoreReportTemplatesAsync, which
        ' dtPath is resolved against, written with forward slashes.
        Dim templates = Path.Combine(_folder, "HyperlinkBase", "Vorlagen")
        Directory.CreateDirectory(templates)
        Dim source = Path.Combine(_folder, "brief.dotx")
        File.WriteAllBytes(source, Enumerable.Range(1, 13).Select(Function(i) CByte(i)).ToArray())
        File.WriteAllText(Path.Combine(templates, "eigen.dotx"), "eigen")
        Scalar(_frontend, "INSERT INTO z_tblPathToOfficeTemplate1 (dtPath) VALUES (?)", "Vorlagen/brief.dotx")
        ' The template is attached as Access does it, through DAO.
        Dim db = New Dao.DBEngine().OpenDatabase(_frontend)
        ' An attachment field can only be filled through its child Recordset2 while the parent row
        ' is in Edit. The child Update has to come before the parent Update, which saves the row,
        ' and the database is closed before DataManager opens it.
        Dim row = db.OpenRecordset("SELECT dtTemplate FROM z_tblPathToOfficeTemplate1", Dao.RecordsetTypeEnum.dbOpenDynaset)
        row.Edit()
        Dim attachments As Dao.Recordset2 = row.Fields("dtTemplate").Value
        attachments.AddNew()
        attachments.Fields("FileData").LoadFromFile(source)
        attachments.Update()
        row.Update()
        db.Close()
        ' A template file that exists is kept, even with no attachment.
        Scalar(_frontend, "INSERT INTO z_tblPathToOfficeTemplate1 (dtPath) VALUES (?)", "Vorlagen/eigen.dotx")

        Using dm As New DataManager(_frontend)
            ' Wait blocks until the restore finishes so that the files can be checked.
            dm.RestoreReportTemplatesAsync(Path.GetDirectoryName(templates)).Wait()
        End Using
        ' The 13-byte attachment is written back byte for byte, while eigen.dotx keeps its own
        ' content.
        Assert.Equal(File.ReadAllBytes(source), File.ReadAllBytes(Path.Combine(templates, "brief.dotx")))
        Assert.Equal("eigen", File.ReadAllText(Path.Combine(templates, "eigen.dotx")))
        ' Asking row 1 for a "*.pdf" attachment writes nothing and returns False.
        Assert.False(DataUtility.RestoreBLOB(_frontend, "z_tblPathToOfficeTemplate1", "dtTemplate", "ID", 1, Path.Combine(_folder, "x.pdf"), "*.pdf"))
    End Sub
End Class
