' Stores and changes rows of an Access database through OLE DB, covering works, work pieces,
' documents, hanging plans, hanging plan items and contacts, and reads and writes document
' thumbnails kept in an attachment field through DAO. The insert methods run on the shared
' connection _cn through a data adapter. Each adds one new row to a DataTable whose columns feed
' the INSERT parameters by source column, and HandleRowUpdated reads back the new autonumber so
' the method can return it. The insert methods accept an optional transaction, which
' InsertWorkAndDocument uses to store a work, its first work piece and its first document
' together. The update and delete methods instead open a private connection per call and build
' their SQL from whichever dictionary keys are present.
Imports System.Data.OleDb
Imports System.Text

Namespace Data.Backend
Public Class DataManager
    Implements IDisposable

    ''' <summary>
    ''' Database location; the same string builds every OLE DB connection string and is handed to
    ''' DAO's OpenDatabase in the thumbnail methods.
    ''' </summary>
    Private _database As String
    ''' <summary>
    ''' Shared connection, created in the constructor but left closed. The insert methods,
    ''' HandleRowUpdated and UpdateDocumentThumbnail run on it, InsertWorkAndDocument opens and
    ''' closes it, and Dispose releases it.
    ''' </summary>
    Private _cn As OleDbConnection

#Region "Transactions"
    ''' <summary>
    ''' Runs InsertWork and then InsertDocument inside one transaction on _cn, so the work row, its
    ''' work piece and the document row linked to the new work ID are committed together or not at
    ''' all. _cn must be closed on entry because Open is called here, and the Finally block closes
    ''' it again whether the work succeeded or failed.
    ''' </summary>
    Public Sub InsertWorkAndDocument(ByVal dictWorkFields As Dictionary(Of String, Object), ByVal dictDocumentFields As Dictionary(Of String, Object))
        ' Declared outside the Try so the Catch can reach it. It stays Nothing if Open or
        ' BeginTransaction fails, and the Rollback call on Nothing then throws into the inner
        ' Catch.
        Dim transaction As OleDbTransaction = Nothing

        Try
            _cn.Open()

            ' Start a transaction
            transaction = _cn.BeginTransaction()

            ' Insert a work first
            Dim workId As Integer = InsertWork(dictWorkFields, transaction)

            ' The returned work ID becomes the document's fiWork. The same transaction must be
            ' passed, because OLE DB rejects commands on a connection with a pending local
            ' transaction unless they are enlisted in it.
            InsertDocument(workId, dictDocumentFields, transaction)

            ' Commit the transaction
            transaction.Commit()

        Catch ex As Exception
            ' Handle the error.
            Try
                ' A failure is traced, rolled back and then rethrown, so the caller learns
                ' that nothing was stored.
                TraceHelper.WriteTraceException(ex, 0)

                ' Attempt to roll back the transaction.
                transaction.Rollback()

            Catch
                ' Do nothing here; transaction is not active.
            End Try
            Throw

        Finally
            ' Reached after both commit and failure, so _cn is closed again and the next call to
            ' Open can succeed.
            If (_cn.State = ConnectionState.Open) Then
                ' If everything is okay then the connection is in Open state...

                ' Close the connection.
                _cn.Close()
            End If
        End Try
    End Sub
#End Region

#Region "tblWork"
    ''' <summary>
    ''' Inserts one tblWork row from the dictionary, then one tblWorkPiece row for it, and returns
    ''' the new work's autonumber. A missing key leaves a number at 0 and a string or the date as
    ''' Nothing, because TryGetValue writes Nothing back through VB's ByRef conversion.
    ''' dtCirculation is always 1, whatever the dictionary holds. With a transaction, _cn must
    ''' already be open, and both inserts join it.
    ''' </summary>
    Public Function InsertWork(ByVal dictFields As Dictionary(Of String, Object), Optional ByVal transaction As OleDbTransaction = Nothing) As Integer
        Dim wId As Integer
        Using adt As New OleDbDataAdapter()
            Using cmdInsert As New OleDbCommand(), cmdSelect As New OleDbCommand()
                ' Both commands must carry the transaction, and so must the identity query in
                ' HandleRowUpdated, which copies it from the insert command.
                If transaction IsNot Nothing Then
                    cmdSelect.Transaction = transaction
                    cmdInsert.Transaction = transaction
                End If

                cmdSelect.CommandText = "SELECT * FROM tblWork"
                cmdSelect.Connection = _cn

                adt.SelectCommand = cmdSelect

                ' During Update the handler writes the database's autonumber into drNew. Without
                ' it, drNew("ID") would not hold the new value that is read below.
                AddHandler adt.RowUpdated, New OleDbRowUpdatedEventHandler(AddressOf HandleRowUpdated)

                ' OLE DB binds parameters by position, not by name, so the parameters below must
                ' be added in the same order as the placeholders in VALUES.
                cmdInsert.CommandText = "INSERT INTO tblWork (dtDateOfCreation, fiArtist, dtTitle, dtOwnIndex, dtDescription, dtDate, dtCirculation, dtWidth, dtHeight, dtDepth) VALUES (@dtDateOfCreation, @fiArtist, @dtTitle, @dtOwnIndex, @dtDescription, @dtDate, @dtCirculation, @dtWidth, @dtHeight, @dtDepth)"
                cmdInsert.Connection = _cn

                Dim dateOfCreation As String = String.Empty
                ' The Boolean result is ignored. A missing key writes Nothing back, so
                ' dateOfCreation ends up Nothing rather than String.Empty and is stored as DBNull
                ' below.
                dictFields.TryGetValue("dtDateOfCreation", dateOfCreation)

                ' The fourth argument is the source column. At Update the adapter reads each
                ' parameter's value from that column of the new row, so the local variables reach
                ' the database only through drNew.
                cmdInsert.Parameters.Add(New OleDbParameter("dtDateOfCreation", OleDbType.VarChar, 255, "dtDateOfCreation"))

                Dim fiArtist As Integer
                dictFields.TryGetValue("fiArtist", fiArtist)
                cmdInsert.Parameters.Add(New OleDbParameter("fiArtist", OleDbType.Integer, 0, "fiArtist"))

                Dim dtTitle As String = String.Empty
                dictFields.TryGetValue("dtTitle", dtTitle)
                cmdInsert.Parameters.Add(New OleDbParameter("dtTitle", OleDbType.VarChar, 255, "dtTitle"))

                Dim dtOwnIndex As String = String.Empty
                dictFields.TryGetValue("dtOwnIndex", dtOwnIndex)
                cmdInsert.Parameters.Add(New OleDbParameter("dtOwnIndex", OleDbType.VarChar, 255, "dtOwnIndex"))

                Dim dtDescription As String = String.Empty
                dictFields.TryGetValue("dtDescription", dtDescription)
                cmdInsert.Parameters.Add(New OleDbParameter("dtDescription", OleDbType.VarChar, 0, "dtDescription"))

                ' Nullable, so a missing key or a Nothing value can be told apart from a real date
                ' and stored as DBNull.
                Dim dtDate As System.Nullable(Of Date)
                dictFields.TryGetValue("dtDate", dtDate)
                cmdInsert.Parameters.Add(New OleDbParameter("dtDate", OleDbType.Date, 0, "dtDate"))

                ' Not read from the dictionary; every new work starts with a circulation of 1.
                Dim dtCirculation As Integer = 1
                cmdInsert.Parameters.Add(New OleDbParameter("dtCirculation", OleDbType.Integer, 0, "dtCirculation"))

                ' A stored Integer or Double is converted to Decimal on the way back from
                ' TryGetValue; a value that cannot convert throws InvalidCastException.
                Dim dtWidth As Decimal
                dictFields.TryGetValue("dtWidth", dtWidth)
                cmdInsert.Parameters.Add(New OleDbParameter("dtWidth", OleDbType.Numeric, 0, "dtWidth"))

                Dim dtHeight As Decimal
                dictFields.TryGetValue("dtHeight", dtHeight)
                cmdInsert.Parameters.Add(New OleDbParameter("dtHeight", OleDbType.Numeric, 0, "dtHeight"))

                Dim dtDepth As Decimal
                dictFields.TryGetValue("dtDepth", dtDepth)
                cmdInsert.Parameters.Add(New OleDbParameter("dtDepth", OleDbType.Numeric, 0, "dtDepth"))

                adt.InsertCommand = cmdInsert

                Dim tblWork As New DataTable()
                ' Fill loads every existing tblWork row to obtain the columns, opening and closing
                ' _cn itself if it is closed. Those rows stay Unchanged, so the Update below sends
                ' only the one INSERT for the Added row.
                adt.Fill(tblWork)
                Dim drNew As DataRow = tblWork.NewRow()

                ' Example: with no dtDateOfCreation key the column gets DBNull, and with "1987" it
                ' gets that text.
                drNew("dtDateOfCreation") = If(dateOfCreation Is Nothing, DBNull.Value, dateOfCreation)
                drNew("fiArtist") = fiArtist
                drNew("dtTitle") = dtTitle
                drNew("dtOwnIndex") = dtOwnIndex
                drNew("dtDescription") = dtDescription
                drNew("dtDate") = If(dtDate Is Nothing, DBNull.Value, dtDate)
                drNew("dtCirculation") = dtCirculation
                drNew("dtWidth") = dtWidth
                drNew("dtHeight") = dtHeight
                drNew("dtDepth") = dtDepth

                tblWork.Rows.Add(drNew)
                ' Update runs cmdInsert for drNew and raises RowUpdated, where HandleRowUpdated
                ' sets drNew("ID") before InsertWorkPiece uses it.
                adt.Update(tblWork)

                ' Add the workpiece
                InsertWorkPiece(drNew("ID"), transaction)

                ' The value HandleRowUpdated fetched for the new work; it is valid only after
                ' Update has run.
                wId = drNew("ID")
            End Using
        End Using

        Return wId
    End Function

    ''' <summary>
    ''' Adds the tblWorkPiece row that links to workId, always with number 1, inside the given
    ''' transaction. No RowUpdated handler is attached, so the new piece's ID is not read back.
    ''' </summary>
    Private Sub InsertWorkPiece(workId As Integer, Optional transaction As OleDbTransaction = Nothing)
        Using adt As New OleDbDataAdapter()
            Using cmdInsert = New OleDbCommand(), cmdSelect = New OleDbCommand()
                If transaction IsNot Nothing Then
                    cmdInsert.Transaction = transaction
                    cmdSelect.Transaction = transaction
                End If

                cmdSelect.CommandText = "SELECT * FROM tblWorkPiece"
                cmdSelect.Connection = _cn

                adt.SelectCommand = cmdSelect

                cmdInsert.Connection = _cn

                cmdInsert.Parameters.Add(New OleDbParameter("fiWork", OleDbType.Integer, 0, "fiWork"))
                cmdInsert.Parameters.Add(New OleDbParameter("dtNumber", OleDbType.Integer, 0, "dtNumber"))

                cmdInsert.CommandText = "INSERT INTO tblWorkPiece (fiWork, dtNumber) VALUES (@fiWork, @dtNumber)"

                adt.InsertCommand = cmdInsert

                Dim tbl As New DataTable()
                ' FillSchema reads only the column definitions, not rows, which is all NewRow
                ' needs.
                adt.FillSchema(tbl, SchemaType.Source)

                Dim drNew As DataRow = tbl.NewRow()

                drNew("fiWork") = workId
                drNew("dtNumber") = 1

                tbl.Rows.Add(drNew)
                adt.Update(tbl)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Updates only the tblWork columns whose keys appear in the dictionary, on a separate
    ''' connection that is not part of any transaction on _cn. The recognized keys are dtDate,
    ''' dtDateOfCreation, fiArtist, dtTitle, dtDescription, dtWidth, dtHeight and dtDepth; other
    ''' keys are ignored. At least one recognized key is needed for the SET list to be non-empty.
    ''' </summary>
    Public Sub UpdateWork(ByVal ID As Integer, ByVal dictFields As Dictionary(Of String, Object))
        Dim sqlBuilder As New StringBuilder("UPDATE tblWork SET ")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand()
            cmd.Connection = cn

            Dim dtDateVal As System.Nullable(Of Date)
            ' The Boolean decides whether the column is touched at all. A key present with the
            ' value Nothing sets the column to DBNull, while a missing key leaves the column
            ' unchanged.
            If dictFields.TryGetValue("dtDate", dtDateVal) Then

                ' A comma is written only when an earlier assignment exists. Example: the keys
                ' dtTitle and dtWidth give "UPDATE tblWork SET dtTitle = @dtTitle, dtWidth =
                ' @dtWidth WHERE ID = @ID".
                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtDate", OleDbType.Date) With {.Value = If(dtDateVal Is Nothing, DBNull.Value, dtDateVal)})
                sqlBuilder.Append("dtDate = @dtDate")
            End If

            Dim dateOfCreation As String = String.Empty
            If dictFields.TryGetValue("dtDateOfCreation", dateOfCreation) Then
                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtDateOfCreation", OleDbType.WChar) With {.Value = If(dateOfCreation Is Nothing, DBNull.Value, dateOfCreation)})
                sqlBuilder.Append("dtDateOfCreation = @dtDateOfCreation")
            End If

            Dim fiArtistVal As System.Nullable(Of Integer)
            If dictFields.TryGetValue("fiArtist", fiArtistVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("fiArtist", OleDbType.Integer) With {.Value = If(fiArtistVal Is Nothing, DBNull.Value, fiArtistVal)})
                sqlBuilder.Append("fiArtist = @fiArtist")
            End If

            Dim dtTitleVal As String = String.Empty
            If dictFields.TryGetValue("dtTitle", dtTitleVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtTitle", OleDbType.WChar) With {.Value = If(dtTitleVal Is Nothing, DBNull.Value, dtTitleVal)})
                sqlBuilder.Append("dtTitle = @dtTitle")
            End If

            Dim dtDescriptionVal As String = String.Empty
            If dictFields.TryGetValue("dtDescription", dtDescriptionVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtDescription", OleDbType.WChar) With {.Value = If(dtDescriptionVal Is Nothing, DBNull.Value, dtDescriptionVal)})
                sqlBuilder.Append("dtDescription = @dtDescription")
            End If

            Dim dtWidthVal As Decimal
            If dictFields.TryGetValue("dtWidth", dtWidthVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                ' A key present with the value Nothing arrives here as 0, because converting
                ' Nothing back to Decimal yields 0.
                cmd.Parameters.Add(New OleDbParameter("dtWidth", dtWidthVal))
                sqlBuilder.Append("dtWidth = @dtWidth")
            End If

            Dim dtHeightVal As Decimal
            If dictFields.TryGetValue("dtHeight", dtHeightVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtHeight", dtHeightVal))
                sqlBuilder.Append("dtHeight = @dtHeight")
            End If

            Dim dtDepthVal As Decimal
            If dictFields.TryGetValue("dtDepth", dtDepthVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtDepth", dtDepthVal))
                sqlBuilder.Append("dtDepth = @dtDepth")
            End If

            ' Added last because OLE DB binds by position and @ID is the final placeholder in the
            ' statement.
            cmd.Parameters.Add(New OleDbParameter("ID", ID))
            sqlBuilder.Append(" WHERE ID = @ID")

            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Deletes the tblWork row with the given ID on its own connection. It issues no statement for
    ''' the linked tblWorkPiece or tblDocument rows.
    ''' </summary>
    Public Sub DeleteWork(ByVal ID As Integer)
        Dim sqlBuilder As New StringBuilder("DELETE FROM tblWork")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand() With {
                .Connection = cn
            }
            cmd.Parameters.Add(New OleDbParameter("ID", ID))

            sqlBuilder.Append(" WHERE ID = @ID")
            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub
#End Region

#Region "tblDocument"
    ''' <summary>
    ''' Reads the dtThumbnail attachment of the document row with ID documentId and dtSort 1 through
    ''' DAO and saves it as exportPath\thumbnailName. A missing row or an empty attachment field is
    ''' only traced, not thrown, so the caller gets no file and no exception in that case.
    ''' </summary>
    Public Sub ExportDocumentThumbnail(documentId As Integer, exportPath As String, Optional thumbnailName As String = "thumbnail.jpg")
        ' Example: exportPath "exports" with the default name gives "exports\thumbnail.jpg".
        ' exportPath names a folder and gets no trailing-separator handling.
        Dim fileFullPath As String = $"{exportPath}\{thumbnailName}"

        Try
            ' Any older file at that path is removed first, so SaveToFile writes to a path that
            ' does not yet exist. If the removal fails, the method traces the error and returns
            ' without exporting.
            If (System.IO.File.Exists(fileFullPath)) Then
                System.IO.File.Delete(fileFullPath)
            End If
        Catch ex As Exception
            TraceHelper.WriteTraceException(ex, 0)
            Exit Sub
        End Try

        ' A new DAO engine opens _database directly, independent of _cn and of any transaction on
        ' it.
        Dim dbe As Microsoft.Office.Interop.Access.Dao.DBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine()
        Dim dbCurrentDatabase As Microsoft.Office.Interop.Access.Dao.Database = dbe.OpenDatabase(_database)
        ' The database is closed also when the export fails.
        Try
            ' A snapshot recordset is read-only, which is enough here. Rows whose dtSort is not 1
            ' do not match, so only a document sorted first can be exported.
            Dim rr As Microsoft.Office.Interop.Access.Dao.Recordset = dbCurrentDatabase.OpenRecordset($"SELECT dtThumbnail FROM tblDocument WHERE ID={documentId} AND dtSort=1", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenSnapshot)

            If rr.EOF Then
                TraceHelper.WriteTrace($"Thumbnail for document {documentId} not found!!", 0)
            Else
                ' An attachment field's Value is itself a Recordset2 with one record per attached
                ' file, and FileData is the field that holds the file's contents.
                Dim rr2 As Microsoft.Office.Interop.Access.Dao.Recordset2 = rr.Fields("dtThumbnail").Value

                ' Only the current record, the first attachment, is saved; any further attachments
                ' in the field are ignored.
                If Not (rr2.EOF) Then
                    Dim dtThumbFieldDao2 As Microsoft.Office.Interop.Access.Dao.Field2 = rr2.Fields("FileData")
                    dtThumbFieldDao2.SaveToFile(fileFullPath)
                Else
                    TraceHelper.WriteTrace($"Thumbnail for document {documentId} not found!!", 0)
                End If
                rr2.Close()
            End If
            rr.Close()
        Finally
            dbCurrentDatabase.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the file at filePath as a new attachment in the dtThumbnail field of the document row
    ''' with ID documentId and dtSort 1, through its own DAO database handle. Existing attachments
    ''' are left in place, and ExportDocumentThumbnail later saves only the first one.
    ''' </summary>
    Public Sub SaveThumbnailInDocument(documentId As Integer, filePath As String)
        Dim dbe As Microsoft.Office.Interop.Access.Dao.DBEngine = New Microsoft.Office.Interop.Access.Dao.DBEngine()
        Dim dbCurrentDatabase As Microsoft.Office.Interop.Access.Dao.Database = dbe.OpenDatabase(_database)
        ' The database is closed also when the file can't be loaded, which drops the edit.
        Try
            ' A dynaset is used because the row is edited; a snapshot recordset could not be.
            Dim rr As Microsoft.Office.Interop.Access.Dao.Recordset = dbCurrentDatabase.OpenRecordset($"SELECT dtThumbnail FROM tblDocument WHERE ID={documentId} AND dtSort=1", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            If rr.EOF Then
                TraceHelper.WriteTrace($"Thumbnail for document {documentId} not found!!", 0)
            Else
                ' The parent row must be in Edit mode before its attachment recordset can take a
                ' new record.
                rr.Edit()

                Dim rr2 As Microsoft.Office.Interop.Access.Dao.Recordset2 = rr.Fields("dtThumbnail").Value
                rr2.AddNew()

                Dim dtThumbFieldDao2 As Microsoft.Office.Interop.Access.Dao.Field2 = rr2.Fields("FileData")
                dtThumbFieldDao2.LoadFromFile(filePath)

                ' The child record is saved first, and rr.Update then writes the parent row that
                ' owns the changed attachment field.
                rr2.Update()
                rr2.Close()

                rr.Update()
                rr.Close()
            End If
        Finally
            dbCurrentDatabase.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the attachment data of document documentId with the bytes of filePath\thumbnail.jpg
    ''' through an SQL UPDATE on _cn. Unlike the DAO methods it can join a transaction, but _cn must
    ''' already be open because ExecuteNonQuery does not open it. filePath names a folder, and the
    ''' file name is fixed.
    ''' </summary>
    Public Sub UpdateDocumentThumbnail(documentId As Integer, filePath As String, Optional transaction As OleDbTransaction = Nothing)
        Dim fileFullPath As String = $"{filePath}\thumbnail.jpg"

        Using cmdUpdate As New OleDbCommand()
            If transaction IsNot Nothing Then
                cmdUpdate.Transaction = transaction
            End If

            cmdUpdate.Connection = _cn
            cmdUpdate.CommandText = "UPDATE tblDocument SET dtThumbnail.FileData = @dtThumbnail WHERE ID = @fiDocument"

            ' The file must exist, because FileMode.Open throws FileNotFoundException otherwise.
            Dim fs As New System.IO.FileStream(fileFullPath, IO.FileMode.Open, IO.FileAccess.Read)
            Dim br As New System.IO.BinaryReader(fs)
            ' VB array bounds are upper bounds, so Length - 1 gives exactly Length bytes, and an
            ' empty file gives an empty array. CInt throws OverflowException for a file longer
            ' than Integer.MaxValue bytes.
            Dim fileData(CInt(fs.Length) - 1) As Byte

            'Read file from file stream
            br.Read(fileData, 0, CInt(fs.Length))
            fs.Close()

            ' Added in the order of the placeholders, because OLE DB matches parameters by
            ' position.
            cmdUpdate.Parameters.AddWithValue("@dtThumbnail", fileData)
            cmdUpdate.Parameters.AddWithValue("@fiDocument", documentId)

            cmdUpdate.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Inserts a tblDocument row linked to the work fiWork and returns its autonumber. dtPicture is
    ''' always True and dtSort always 1, whatever the dictionary holds. dtDescription, dtWidth,
    ''' dtHeight and dtHyperlink come from the dictionary, and missing ones become Nothing or 0.
    ''' </summary>
    Public Function InsertDocument(fiWork As Integer, dictDocFields As Dictionary(Of String, Object), Optional transaction As OleDbTransaction = Nothing) As Integer
        Dim dId As Integer

        Using adt As New OleDbDataAdapter()
            Using cmdInsert = New OleDbCommand(), cmdSelect As New OleDbCommand()
                If transaction IsNot Nothing Then
                    cmdSelect.Transaction = transaction
                    cmdInsert.Transaction = transaction
                End If

                cmdSelect.CommandText = "SELECT * FROM tblDocument"
                cmdSelect.Connection = _cn

                adt.SelectCommand = cmdSelect

                ' Needed so that drNew("ID") holds the autonumber after Update, as in InsertWork.
                AddHandler adt.RowUpdated, New OleDbRowUpdatedEventHandler(AddressOf HandleRowUpdated)

                cmdInsert.CommandText = "INSERT INTO tblDocument (dtPicture, fiWork, dtSort, dtDescription, dtWidth, dtHeight, dtHyperlink) VALUES (@dtPicture, @fiWork, @dtSort, @dtDescription, @dtWidth, @dtHeight, @dtHyperlink)"
                cmdInsert.Connection = _cn

                Dim dtPicture As Boolean = True
                cmdInsert.Parameters.Add(New OleDbParameter("dtPicture", OleDbType.Boolean, 0, "dtPicture"))

                ' Its value comes from the fiWork argument, not from the dictionary.
                cmdInsert.Parameters.Add(New OleDbParameter("fiWork", OleDbType.Integer, 0, "fiWork"))

                ' The thumbnail methods select only dtSort=1, so a document inserted here is the
                ' one they find.
                Dim dtSort As Integer = 1
                cmdInsert.Parameters.Add(New OleDbParameter("dtSort", OleDbType.SmallInt, 0, "dtSort"))

                Dim dtDescription As String = String.Empty
                dictDocFields.TryGetValue("dtDescription", dtDescription)
                cmdInsert.Parameters.Add(New OleDbParameter("dtDescription", OleDbType.WChar, 0, "dtDescription"))

                Dim dtWidth As Decimal
                dictDocFields.TryGetValue("dtWidth", dtWidth)
                cmdInsert.Parameters.Add(New OleDbParameter("dtWidth", OleDbType.Numeric, 0, "dtWidth"))

                Dim dtHeight As Decimal
                dictDocFields.TryGetValue("dtHeight", dtHeight)
                cmdInsert.Parameters.Add(New OleDbParameter("dtHeight", OleDbType.Numeric, 0, "dtHeight"))

                Dim dtHyperlink As String = String.Empty
                dictDocFields.TryGetValue("dtHyperlink", dtHyperlink)
                cmdInsert.Parameters.Add(New OleDbParameter("dtHyperlink", OleDbType.WChar, 0, "dtHyperlink"))

                adt.InsertCommand = cmdInsert

                Dim tblDocument As New DataTable()
                ' FillSchema fetches only column definitions, unlike the Fill that InsertWork uses
                ' on tblWork.
                adt.FillSchema(tblDocument, SchemaType.Source)
                Dim drNew As DataRow = tblDocument.NewRow()

                drNew("dtPicture") = dtPicture
                drNew("fiWork") = fiWork
                drNew("dtSort") = dtSort
                drNew("dtDescription") = dtDescription
                drNew("dtWidth") = dtWidth
                drNew("dtHeight") = dtHeight
                drNew("dtHyperlink") = dtHyperlink

                tblDocument.Rows.Add(drNew)
                adt.Update(tblDocument)

                ' Set by HandleRowUpdated during the Update above.
                dId = drNew("ID")
            End Using
        End Using

        Return dId
    End Function

    ''' <summary>
    ''' Updates the tblDocument columns named by the keys fiWork, dtSort, dtHyperlink, dtWidth,
    ''' dtHeight and dtDescription on its own connection, using the same comma and parameter-order
    ''' scheme as UpdateWork. A text key present with the value Nothing writes DBNull; a numeric key
    ''' present with Nothing writes 0.
    ''' </summary>
    Public Sub UpdateDocument(ByVal ID As Integer, ByVal dictFields As Dictionary(Of String, Object))
        Dim sqlBuilder As New StringBuilder("UPDATE tblDocument SET ")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand()
            cmd.Connection = cn

            Dim fiWorkVal As Integer
            If dictFields.TryGetValue("fiWork", fiWorkVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("fiWork", fiWorkVal))
                sqlBuilder.Append("fiWork = @fiWork")
            End If

            Dim dtSortVal As Integer
            ' Setting dtSort to anything but 1 hides the document from ExportDocumentThumbnail and
            ' SaveThumbnailInDocument, which both filter on dtSort=1.
            If dictFields.TryGetValue("dtSort", dtSortVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtSort", dtSortVal))
                sqlBuilder.Append("dtSort = @dtSort")
            End If

            Dim dtHyperlinkVal As String = String.Empty
            If dictFields.TryGetValue("dtHyperlink", dtHyperlinkVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtHyperlink", OleDbType.VarChar) With {.Value = If(dtHyperlinkVal Is Nothing, DBNull.Value, dtHyperlinkVal)})
                sqlBuilder.Append("dtHyperlink = @dtHyperlink")
            End If

            Dim dtWidthVal As Decimal
            If dictFields.TryGetValue("dtWidth", dtWidthVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtWidth", CDec(dtWidthVal)))
                sqlBuilder.Append("dtWidth = @dtWidth")
            End If

            Dim dtHeightVal As Decimal
            If dictFields.TryGetValue("dtHeight", dtHeightVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtHeight", CDec(dtHeightVal)))
                sqlBuilder.Append("dtHeight = @dtHeight")
            End If

            Dim dtDescriptionVal As String = String.Empty
            If dictFields.TryGetValue("dtDescription", dtDescriptionVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtDescription", OleDbType.VarChar) With {.Value = If(dtDescriptionVal Is Nothing, DBNull.Value, dtDescriptionVal)})
                sqlBuilder.Append("dtDescription = @dtDescription")
            End If

            ' Always last, to match the WHERE placeholder at the end of the statement.
            cmd.Parameters.Add(New OleDbParameter("ID", ID))
            sqlBuilder.Append(" WHERE ID = @ID")

            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub

    Public Sub DeleteDocument(ByVal ID As Integer)
        Dim sqlBuilder As New StringBuilder("DELETE FROM tblDocument")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand() With {
                .Connection = cn
            }
            cmd.Parameters.Add(New OleDbParameter("ID", ID))

            sqlBuilder.Append(" WHERE ID = @ID")
            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub
#End Region

#Region "tblHangingPlan"
    ''' <summary>
    ''' Updates the tblHangingPlan columns named by the recognized keys on its own connection, in
    ''' the same way as UpdateWork. At least one recognized key is needed for the SET list to be
    ''' non-empty.
    ''' </summary>
    Public Sub UpdateHangingPlan(ByVal ID As Integer, ByVal dictFields As Dictionary(Of String, Object))
        Dim sqlBuilder As New StringBuilder("UPDATE tblHangingPlan SET ")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand()
            cmd.Connection = cn

            Dim dtDescriptionVal As String = String.Empty
            If dictFields.TryGetValue("dtDescription", dtDescriptionVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtDescription", OleDbType.VarChar) With {.Value = If(dtDescriptionVal Is Nothing, DBNull.Value, dtDescriptionVal)})
                sqlBuilder.Append("dtDescription = @dtDescription")
            End If

            Dim dtBackColorIndexVal As Integer
            If dictFields.TryGetValue("dtBackColorIndex", dtBackColorIndexVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtBackColorIndex", dtBackColorIndexVal))
                sqlBuilder.Append("dtBackColorIndex = @dtBackColorIndex")
            End If

            Dim dtWallWidthVal As Integer
            If dictFields.TryGetValue("dtWallWidth", dtWallWidthVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtWallWidth", dtWallWidthVal))
                sqlBuilder.Append("dtWallWidth = @dtWallWidth")
            End If

            ' Typed as String, so a stored number comes back from TryGetValue as text; for
            ' example, 250 becomes "250".
            Dim dtWallHeightVal As String = String.Empty
            If dictFields.TryGetValue("dtWallHeight", dtWallHeightVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                ' Nothing or an empty string becomes "", so this parameter never carries Nothing
                ' and the column receives an empty string.
                If String.IsNullOrEmpty(dtWallHeightVal) Then
                    dtWallHeightVal = ""
                End If

                cmd.Parameters.Add(New OleDbParameter("dtWallHeight", dtWallHeightVal))
                sqlBuilder.Append("dtWallHeight = @dtWallHeight")
            End If

            Dim dtHelplineBluePosXVal As Decimal
            ' Accepts any value VB can convert to Decimal; for example, a stored Integer 12
            ' becomes 12D.
            If dictFields.TryGetValue("dtHelplineBluePosX", dtHelplineBluePosXVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtHelplineBluePosX", dtHelplineBluePosXVal))
                sqlBuilder.Append("dtHelplineBluePosX = @dtHelplineBluePosX")
            End If

            Dim dtHelplineBluePosYVal As Decimal
            If dictFields.TryGetValue("dtHelplineBluePosY", dtHelplineBluePosYVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtHelplineBluePosY", dtHelplineBluePosYVal))
                sqlBuilder.Append("dtHelplineBluePosY = @dtHelplineBluePosY")
            End If

            Dim dtHelplineRedPosXVal As Decimal
            If dictFields.TryGetValue("dtHelplineRedPosX", dtHelplineRedPosXVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtHelplineRedPosX", dtHelplineRedPosXVal))
                sqlBuilder.Append("dtHelplineRedPosX = @dtHelplineRedPosX")
            End If

            Dim dtHelplineRedPosYVal As Decimal
            If dictFields.TryGetValue("dtHelplineRedPosY", dtHelplineRedPosYVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtHelplineRedPosY", dtHelplineRedPosYVal))
                sqlBuilder.Append("dtHelplineRedPosY = @dtHelplineRedPosY")
            End If

            ' Last, because OLE DB binds by position and @ID closes the statement.
            cmd.Parameters.Add(New OleDbParameter("ID", ID))
            sqlBuilder.Append(" WHERE ID = @ID")

            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Deletes one tblHangingPlan row by ID on its own connection. It issues no statement for the
    ''' tblHangingPlanItem rows that point at it.
    ''' </summary>
    Public Sub DeleteHangingPlan(ByVal ID As Integer)
        Dim sqlBuilder As New StringBuilder("DELETE FROM tblHangingPlan")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand() With {
                .Connection = cn
            }
            cmd.Parameters.Add(New OleDbParameter("ID", ID))

            sqlBuilder.Append(" WHERE ID = @ID")
            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub
#End Region

#Region "tblHangingPlanItem"
    ''' <summary>
    ''' Inserts a tblHangingPlanItem row that places document fiDocument on hanging plan
    ''' fiHangingPlan, and returns its autonumber. Size and position come from the dictionary as
    ''' Integers, with missing ones becoming 0, and a missing dtNote becomes Nothing.
    ''' </summary>
    Public Function InsertHangingPlanItem(fiHangingPlan As Integer, fiDocument As Integer, dictHangingPlanItemFields As Dictionary(Of String, Object), Optional transaction As OleDbTransaction = Nothing) As Integer
        Dim hpiId As Integer

        Using adt As New OleDbDataAdapter()
            Using cmdInsert = New OleDbCommand(), cmdSelect As New OleDbCommand()
                If transaction IsNot Nothing Then
                    cmdSelect.Transaction = transaction
                    cmdInsert.Transaction = transaction
                End If

                cmdSelect.CommandText = "SELECT * FROM tblHangingPlanItem"
                cmdSelect.Connection = _cn

                adt.SelectCommand = cmdSelect

                AddHandler adt.RowUpdated, New OleDbRowUpdatedEventHandler(AddressOf HandleRowUpdated)

                cmdInsert.CommandText = "INSERT INTO tblHangingPlanItem (fiHangingPlan, fiDocument, dtNewWidth, dtNewHeight, dtPosX, dtPosY, dtNote) VALUES (@fiHangingPlan, @fiDocument, @dtNewWidth, @dtNewHeight, @dtPosX, @dtPosY, @dtNote)"
                cmdInsert.Connection = _cn

                ' Both foreign keys come from the arguments, not the dictionary, and reach the
                ' command through their source columns in the new row.
                cmdInsert.Parameters.Add(New OleDbParameter("fiHangingPlan", OleDbType.Integer, 0, "fiHangingPlan"))
                cmdInsert.Parameters.Add(New OleDbParameter("fiDocument", OleDbType.Integer, 0, "fiDocument"))

                ' A fractional stored value is rounded when converted to Integer, with halves
                ' rounding to even, so 12.5 becomes 12 and 13.5 becomes 14.
                Dim dtNewWidth As Integer
                dictHangingPlanItemFields.TryGetValue("dtNewWidth", dtNewWidth)
                cmdInsert.Parameters.Add(New OleDbParameter("dtNewWidth", OleDbType.Integer, 0, "dtNewWidth"))

                Dim dtNewHeight As Integer
                dictHangingPlanItemFields.TryGetValue("dtNewHeight", dtNewHeight)
                cmdInsert.Parameters.Add(New OleDbParameter("dtNewHeight", OleDbType.Integer, 0, "dtNewHeight"))

                Dim dtPosX As Integer
                dictHangingPlanItemFields.TryGetValue("dtPosX", dtPosX)
                cmdInsert.Parameters.Add(New OleDbParameter("dtPosX", OleDbType.Integer, 0, "dtPosX"))

                Dim dtPosY As Integer
                dictHangingPlanItemFields.TryGetValue("dtPosY", dtPosY)
                cmdInsert.Parameters.Add(New OleDbParameter("dtPosY", OleDbType.Integer, 0, "dtPosY"))

                Dim dtNote As String = String.Empty
                dictHangingPlanItemFields.TryGetValue("dtNote", dtNote)
                cmdInsert.Parameters.Add(New OleDbParameter("dtNote", OleDbType.WChar, 0, "dtNote"))

                adt.InsertCommand = cmdInsert

                Dim tblHangingPlanItem As New DataTable()
                adt.FillSchema(tblHangingPlanItem, SchemaType.Source)
                Dim drNew As DataRow = tblHangingPlanItem.NewRow()

                drNew("fiHangingPlan") = fiHangingPlan
                drNew("fiDocument") = fiDocument
                drNew("dtNewWidth") = dtNewWidth
                drNew("dtNewHeight") = dtNewHeight
                drNew("dtPosX") = dtPosX
                drNew("dtPosY") = dtPosY
                drNew("dtNote") = dtNote

                tblHangingPlanItem.Rows.Add(drNew)
                adt.Update(tblHangingPlanItem)

                ' Holds the autonumber only because HandleRowUpdated ran during the Update above.
                hpiId = drNew("ID")
            End Using
        End Using

        Return hpiId
    End Function

    ''' <summary>
    ''' Updates the tblHangingPlanItem columns named by the keys fiHangingPlan, fiDocument,
    ''' dtNewWidth, dtNewHeight, dtPosX, dtPosY and dtNote on its own connection. The change commits
    ''' on its own, so a rollback on _cn does not undo it.
    ''' </summary>
    Public Sub UpdateHangingPlanItem(ByVal ID As Integer, ByVal dictFields As Dictionary(Of String, Object))
        Dim sqlBuilder As New StringBuilder("UPDATE tblHangingPlanItem SET ")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand()
            cmd.Connection = cn

            Dim fiHangingPlanVal As Integer
            If dictFields.TryGetValue("fiHangingPlan", fiHangingPlanVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("fiHangingPlan", fiHangingPlanVal))
                sqlBuilder.Append("fiHangingPlan = @fiHangingPlan")
            End If

            Dim fiDocumentVal As Integer
            If dictFields.TryGetValue("fiDocument", fiDocumentVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("fiDocument", fiDocumentVal))
                sqlBuilder.Append("fiDocument = @fiDocument")
            End If

            Dim dtNewWidthVal As Integer
            If dictFields.TryGetValue("dtNewWidth", dtNewWidthVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtNewWidth", dtNewWidthVal))
                sqlBuilder.Append("dtNewWidth = @dtNewWidth")
            End If

            Dim dtNewHeightVal As Integer
            If dictFields.TryGetValue("dtNewHeight", dtNewHeightVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtNewHeight", dtNewHeightVal))
                sqlBuilder.Append("dtNewHeight = @dtNewHeight")
            End If

            Dim dtPosXVal As Integer
            If dictFields.TryGetValue("dtPosX", dtPosXVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtPosX", dtPosXVal))
                sqlBuilder.Append("dtPosX = @dtPosX")
            End If

            Dim dtPosYVal As Integer
            If dictFields.TryGetValue("dtPosY", dtPosYVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtPosY", dtPosYVal))
                sqlBuilder.Append("dtPosY = @dtPosY")
            End If

            Dim dtNoteVal As String = String.Empty
            If dictFields.TryGetValue("dtNote", dtNoteVal) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtNote", OleDbType.VarChar) With {.Value = If(dtNoteVal Is Nothing, DBNull.Value, dtNoteVal)})
                sqlBuilder.Append("dtNote = @dtNote")
            End If

            ' Last, matching the final WHERE placeholder under positional binding.
            cmd.Parameters.Add(New OleDbParameter("ID", ID))
            sqlBuilder.Append(" WHERE ID = @ID")

            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Deletes one tblHangingPlanItem row by ID on its own connection.
    ''' </summary>
    Public Sub DeleteHangingPlanItem(ByVal ID As Integer)
        Dim sqlBuilder As New StringBuilder("DELETE FROM tblHangingPlanItem")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand() With {
                .Connection = cn
            }
            cmd.Parameters.Add(New OleDbParameter("ID", ID))

            sqlBuilder.Append(" WHERE ID = @ID")
            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub
#End Region

#Region "tblContact"
    ''' <summary>
    ''' Inserts a tblContact row with forename and surname and returns its autonumber; a missing
    ''' name key leaves that value Nothing. Like InsertWork, it uses Fill, so all existing contacts
    ''' are read before the single INSERT.
    ''' </summary>
    Public Function InsertContact(ByVal dictFields As Dictionary(Of String, Object), Optional ByVal transaction As OleDbTransaction = Nothing) As Integer
        Dim cId As Integer
        Using adt As New OleDbDataAdapter()
            Using cmdInsert = New OleDbCommand(), cmdSelect = New OleDbCommand()
                If transaction IsNot Nothing Then
                    cmdSelect.Transaction = transaction
                    cmdInsert.Transaction = transaction
                End If

                cmdSelect.CommandText = "SELECT * FROM tblContact"
                cmdSelect.Connection = _cn

                adt.SelectCommand = cmdSelect

                AddHandler adt.RowUpdated, New OleDbRowUpdatedEventHandler(AddressOf HandleRowUpdated)

                cmdInsert.CommandText = "INSERT INTO tblContact (dtForename, dtSurname) VALUES (@dtForename, @dtSurname)"
                cmdInsert.Connection = _cn

                ' The same string serves as dictionary key, parameter name and source column,
                ' which keeps the three in step.
                Dim dtForename As String = "dtForename"
                Dim dtForenameValue As String = String.Empty
                dictFields.TryGetValue(dtForename, dtForenameValue)
                cmdInsert.Parameters.Add(New OleDbParameter(dtForename, OleDbType.VarChar, 255, dtForename))

                Dim dtSurname As String = "dtSurname"
                Dim dtSurnameValue As String = String.Empty
                dictFields.TryGetValue(dtSurname, dtSurnameValue)
                cmdInsert.Parameters.Add(New OleDbParameter(dtSurname, OleDbType.VarChar, 255, dtSurname))

                adt.InsertCommand = cmdInsert

                Dim tblContact As New DataTable()
                adt.Fill(tblContact)
                Dim drNew As DataRow = tblContact.NewRow()

                drNew("dtForename") = dtForenameValue
                drNew("dtSurname") = dtSurnameValue

                tblContact.Rows.Add(drNew)
                adt.Update(tblContact)

                ' Read after Update, once HandleRowUpdated has stored the autonumber in drNew.
                cId = drNew("ID")
            End Using
        End Using

        Return cId
    End Function

    ''' <summary>
    ''' Updates dtForename and/or dtSurname of one contact on its own connection. A key present with
    ''' the value Nothing writes DBNull, and at least one of the two keys is needed for the SET list
    ''' to be non-empty.
    ''' </summary>
    Public Sub UpdateContact(ByVal ID As Integer, ByVal dictFields As Dictionary(Of String, Object))
        Dim sqlBuilder As New StringBuilder("UPDATE tblContact SET ")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand()
            cmd.Connection = cn

            Dim dtForename As String = String.Empty
            If dictFields.TryGetValue("dtForename", dtForename) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtForename", OleDbType.WChar) With {.Value = If(dtForename Is Nothing, DBNull.Value, dtForename)})
                sqlBuilder.Append("dtForename = @dtForename")
            End If

            Dim dtSurname As String = String.Empty
            If dictFields.TryGetValue("dtSurname", dtSurname) Then

                If (cmd.Parameters.Count > 0) Then
                    sqlBuilder.Append(", ")
                End If

                cmd.Parameters.Add(New OleDbParameter("dtSurname", OleDbType.WChar) With {.Value = If(dtSurname Is Nothing, DBNull.Value, dtSurname)})
                sqlBuilder.Append("dtSurname = @dtSurname")
            End If

            cmd.Parameters.Add(New OleDbParameter("ID", ID))
            sqlBuilder.Append(" WHERE ID = @ID")

            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Deletes one tblContact row by ID on its own connection.
    ''' </summary>
    Public Sub DeleteContact(ByVal ID As Integer)
        Dim sqlBuilder As New StringBuilder("DELETE FROM tblContact")

        Using cn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            cn.Open()

            Dim cmd As New OleDbCommand() With {
                .Connection = cn
            }
            cmd.Parameters.Add(New OleDbParameter("ID", ID))

            sqlBuilder.Append(" WHERE ID = @ID")
            cmd.CommandText = sqlBuilder.ToString()
            cmd.ExecuteNonQuery()

            cmd.Parameters.Clear()

            cn.Close()
        End Using
    End Sub
#End Region

    Private Sub HandleRowUpdated(ByVal sender As Object, ByVal e As OleDbRowUpdatedEventArgs)
        ' Continue means the row was sent without error. Other statuses and other statement types
        ' are left untouched.
        If (e.Status = UpdateStatus.Continue AndAlso e.StatementType = StatementType.Insert) Then
            ' Get the Autonumber and store it in the ID column.
            Using cmdNewID As New OleDbCommand("SELECT @@IDENTITY", _cn)
                ' When the insert ran in a transaction, the identity query must join it, because
                ' OLE DB rejects an unenlisted command on a connection with a pending transaction.
                If e.Command.Transaction IsNot Nothing Then
                    cmdNewID.Transaction = e.Command.Transaction
                End If

                ' The scalar is turned into text and parsed; for example, a result of 42 gives the
                ' ID 42. The inserted table must have a column named ID.
                e.Row("ID") = Integer.Parse(cmdNewID.ExecuteScalar().ToString())
                ' Marks the row Unchanged, so the newly written ID does not count as a pending
                ' change.
                e.Row.AcceptChanges()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Stores the database location and creates _cn without opening it, so no database access
    ''' happens until a method is called.
    ''' </summary>
    Public Sub New(ByVal backendDatabase As String)
        _database = backendDatabase
        _cn = New OleDbConnection(DataUtility.GetConnectionString(_database))
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Becomes True after the first Dispose call, so later calls leave _cn alone.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Closes and disposes _cn only on the first call, and only when disposing is True.
        ' Dispose() below is the only shown caller, and it passes True.
        If Not Me.disposedValue Then
            If disposing Then
                _cn.Close()
                _cn.Dispose()
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) would not close _cn.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region
End Class
End Namespace
