Imports MinoLor.Data
Imports MinoLor.Data.Backend

Public Class BackendDataTests
    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own folder
    ''' and backend database file. Tests that expect ID 1 or the first row depend on that.
    ''' </summary>
    Private ReadOnly _folder As String = NewFolder()
    Private ReadOnly _backend As String = MakeDb(Path.Combine(_folder, "quararexb.accdb"), "backend")

    ''' <summary>
    ''' Reads its arguments as alternating name and value pairs. For example, Fields("dtTitle",
    ''' "Bild", "dtWidth", 30D) gives two entries. An odd count fails on pairs(i + 1), and a name
    ''' that appears twice keeps its last value.
    ''' </summary>
    Private Function Fields(ParamArray pairs() As Object) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)
        For i = 0 To pairs.Length - 1 Step 2
            result(CStr(pairs(i))) = pairs(i + 1)
        Next
        Return result
    End Function

    <Fact>
    Public Sub InsertWorkAnswersItsIdAndAddsTheFirstPiece()
        Using dm As New DataManager(_backend)
            ' The IDs are 1 and 2 only because the table starts empty in each fresh backend.
            Assert.Equal(1, dm.InsertWork(Fields("dtTitle", "Erste")))
            Assert.Equal(2, dm.InsertWork(Fields("dtTitle", "Zweite", "dtWidth", 12.5D, "dtDate", #5/1/2020#, "fiArtist", 7)))
        End Using
        ' The stored rows are read back to check that the column types and values came through.
        ' The first work was given no date, so its dtDate is NULL.
        Dim works = DataUtility.ExecuteSelect(_backend, "SELECT * FROM tblWork ORDER BY ID")
        Assert.Equal(GetType(Integer), works.Columns("ID").DataType)
        Assert.Equal(GetType(Decimal), works.Columns("dtWidth").DataType)
        Assert.Equal(12.5D, works.Rows(1)("dtWidth"))
        Assert.Equal(#5/1/2020#, works.Rows(1)("dtDate"))
        Assert.True(IsDBNull(works.Rows(0)("dtDate")))
        ' Each inserted work also gets one tblWorkPiece row with dtNumber 1, so two works give a
        ' count of 2. COUNT(*) comes back as a Long.
        Assert.Equal(2L, Scalar(_backend, "SELECT COUNT(*) FROM tblWorkPiece WHERE dtNumber = 1 AND fiWork IN (1, 2)"))
    End Sub

    <Fact>
    Public Sub DocumentThumbnailIsSavedAndExported()
        Dim thumbnail = Path.Combine(_folder, "in.jpg")
        File.WriteAllBytes(thumbnail, {1, 2, 3, 4})
        Using dm As New DataManager(_backend)
            Dim workId = dm.InsertWork(Fields("dtTitle", "Bild"))
            Dim docId = dm.InsertDocument(workId, Fields("dtHyperlink", "a.jpg", "dtWidth", 30D))
            ' Exporting before any thumbnail is saved must not create the target file.
            dm.ExportDocumentThumbnail(docId, _folder, "none.jpg")
            Assert.False(File.Exists(Path.Combine(_folder, "none.jpg")))

            dm.SaveThumbnailInDocument(docId, thumbnail)
            dm.ExportDocumentThumbnail(docId, _folder, "out.jpg")
        End Using
        ' The four bytes written to in.jpg must come out unchanged after being stored in the
        ' document and exported again.
        Assert.Equal({1, 2, 3, 4}, File.ReadAllBytes(Path.Combine(_folder, "out.jpg")))
        Dim docs = DataUtility.ExecuteSelect(_backend, "SELECT dtSort, dtPicture, dtWidth FROM tblDocument")
        ' The test expects the first document of a work to get dtSort 1 and dtPicture True.
        Assert.Equal(CShort(1), docs.Rows(0)("dtSort"))
        Assert.Equal(True, docs.Rows(0)("dtPicture"))
        Assert.Equal(30, docs.Rows(0)("dtWidth"))
    End Sub

    <Fact>
    Public Sub EachKindIsUpdatedAndDeleted()
        Using dm As New DataManager(_backend)
            Dim workId = dm.InsertWork(Fields("dtTitle", "Alt"))
            Dim docId = dm.InsertDocument(workId, Fields("dtDescription", "Alt"))
            Dim contactId = dm.InsertContact(Fields("dtForename", "Ada", "dtSurname", "Alt"))
            Scalar(_backend, "INSERT INTO tblHangingPlan (dtDescription) VALUES (?)", "Alt")
            ' The hanging plan ID is taken as 1 because it is the first row in an empty table.
            Dim itemId = dm.InsertHangingPlanItem(1, docId, Fields("dtNote", "Alt", "dtPosX", 5))

            dm.UpdateWork(workId, Fields("dtTitle", "Neu", "dtDepth", 2.5D))
            dm.UpdateDocument(docId, Fields("dtDescription", "Neu"))
            dm.UpdateContact(contactId, Fields("dtSurname", "Neu"))
            dm.UpdateHangingPlan(1, Fields("dtDescription", "Neu", "dtWallWidth", 400))
            dm.UpdateHangingPlanItem(itemId, Fields("dtNote", "Neu"))
            ' The update dictionaries carry only some fields. dtForename stays "Ada" and dtPosX
            ' stays 5, which shows that fields left out of an update keep their values.
            Assert.Equal("Neu|2.5|Neu|Ada Neu|Neu 400|Neu 5", String.Join("|",
                Scalar(_backend, "SELECT dtTitle FROM tblWork"), CDec(Scalar(_backend, "SELECT dtDepth FROM tblWork")),
                Scalar(_backend, "SELECT dtDescription FROM tblDocument"), Scalar(_backend, "SELECT dtForename || ' ' || dtSurname FROM tblContact"),
                Scalar(_backend, "SELECT dtDescription || ' ' || dtWallWidth FROM tblHangingPlan"),
                Scalar(_backend, "SELECT dtNote || ' ' || dtPosX FROM tblHangingPlanItem")))

            ' The item is deleted before the plan and document it refers to, and the document
            ' before its work.
            dm.DeleteHangingPlanItem(itemId)
            dm.DeleteHangingPlan(1)
            dm.DeleteContact(contactId)
            dm.DeleteDocument(docId)
            dm.DeleteWork(workId)
        End Using
        ' The counts of all five tables are added into one scalar, so any row left over makes it
        ' non-zero.
        Assert.Equal(0L, Scalar(_backend, "SELECT (SELECT COUNT(*) FROM tblWork) + (SELECT COUNT(*) FROM tblDocument) + (SELECT COUNT(*) FROM tblContact) + (SELECT COUNT(*) FROM tblHangingPlan) + (SELECT COUNT(*) FROM tblHangingPlanItem)"))
    End Sub

    <Fact>
    Public Sub WorkAndDocumentAreStoredTogetherOrNotAtAll()
        Using dm As New DataManager(_backend)
            dm.InsertWorkAndDocument(Fields("dtTitle", "Mit Dokument"), Fields("dtHyperlink", "a.jpg"))
        End Using
        ' fiWork is 1, the ID of the work inserted in the same call.
        Assert.Equal(1L, Scalar(_backend, "SELECT fiWork FROM tblDocument"))

        ' Once the document table is dropped, the document insert can only fail.
        Scalar(_backend, "DROP TABLE tblDocument")
        Using dm As New DataManager(_backend)
            Assert.ThrowsAny(Of Exception)(Sub() dm.InsertWorkAndDocument(Fields("dtTitle", "Ohne Dokument"), Fields("dtHyperlink", "b.jpg")))
        End Using
        ' The counts stay at 1, from the first call. Neither the work nor its work piece from the
        ' failed call remains, so the two inserts succeed or fail together.
        Assert.Equal(1L, Scalar(_backend, "SELECT COUNT(*) FROM tblWork"))
        Assert.Equal(1L, Scalar(_backend, "SELECT COUNT(*) FROM tblWorkPiece"))
    End Sub

    <Fact>
    Public Sub CompactionKeepsTheDataAndReplacesALeftoverCopy()
        Scalar(_backend, "INSERT INTO tblContact (dtForename) VALUES (?)", "Ada")
        ' A stale file sits at the sibling name that compaction uses. It must not stop compaction,
        ' and afterwards the name no longer exists while the contact row survives.
        Dim leftover = Path.Combine(_folder, "quararexb-compacted.accdb")
        File.WriteAllText(leftover, "von früher")
        DataUtility.CompactDatabase(_backend)
        Assert.Equal("Ada", Scalar(_backend, "SELECT dtForename FROM tblContact"))
        Assert.False(File.Exists(leftover))
    End Sub

    <Fact>
    Public Sub DataUtilityReadsAndWritesTheBackendsVersionGuidAndPath()
        ' A fresh backend reports version 1.012 and an empty GUID until one is set.
        Assert.Equal("1.012", DataUtility.GetBackendVersion(_backend))
        Assert.Equal("", DataUtility.GetBackendGUID(_backend))
        DataUtility.SetBackendGUID(_backend, "{guid}")
        DataUtility.SetBackendLastPath(_backend, "C:\alt\quararexb.accdb")
        Assert.Equal("{guid}", DataUtility.GetBackendGUID(_backend))
        Assert.Equal("C:\alt\quararexb.accdb", DataUtility.GetBackendLastPath(_backend))

        Scalar(_backend, "INSERT INTO tblContact (dtForename) VALUES (?), (?)", "A", "B")
        ' ExecuteInsertUpdate answers with the number of rows affected, here both contacts.
        Assert.Equal(2, DataUtility.ExecuteInsertUpdate(_backend, "UPDATE tblContact SET dtSurname = dtForename"))
        Dim table = DataUtility.ExecuteSelect(_backend, "SELECT ID, dtSurname FROM tblContact ORDER BY dtSurname")
        Assert.Equal({"A", "B"}, table.AsEnumerable().Select(Function(r) r.Field(Of String)("dtSurname")))
        ' A missing table surfaces as some exception. A missing database file must raise
        ' FileNotFoundException specifically.
        Assert.ThrowsAny(Of Exception)(Function() DataUtility.ExecuteSelect(_backend, "SELECT * FROM tblMissing"))
        Assert.Throws(Of FileNotFoundException)(Function() DataUtility.GetBackendVersion(Path.Combine(_folder, "missing.accdb")))
    End Sub
End Class
