' Reads and writes backend database files through the ACE OLEDB provider and the DAO engine. Every
' OleDb method opens its own connection from GetConnectionString, runs one command and closes it,
' so no connection is shared between calls. The GUID and LastPath getters and setters all work on
' the single table z_tblVersionBE, which holds the backend's version, GUID and last path.
' CompactDatabase and RestoreBLOB use a DAO engine created through COM, because compacting and
' reading attachment subfields go through DAO.
Imports System.Data.OleDb
Imports System.IO
Imports System.Data
Imports System.Runtime.InteropServices
Imports DAO = Microsoft.Office.Interop.Access.Dao

Namespace Data
Public Class DataUtility

    ''' <summary>
    ''' The path is appended as it is, without quoting, and every OleDb method here builds its
    ''' connection through this function.
    ''' </summary>
    Public Shared Function GetConnectionString(database As String) As String
        Return "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & database
    End Function

    ''' <summary>
    ''' Haalt de versie van de backend op.
    ''' </summary>
    Public Shared Function GetBackendVersion(backendDb As String) As String
        Dim ver As String

        Using backendConn As New OleDbConnection(GetConnectionString(backendDb))
            Using cmd As New OleDbCommand
                backendConn.Open()
                cmd.Connection = backendConn
                cmd.CommandText = "SELECT Version FROM z_tblVersionBE"
                ' ExecuteScalar returns Nothing when the table has no rows, and CType passes that
                ' through as Nothing. A DBNull value would make the cast throw, whereas
                ' Convert.ToString in the other getters turns DBNull into an empty string.
                ver = CType(cmd.ExecuteScalar(), String)
                backendConn.Close()
            End Using
        End Using

        Return ver
    End Function

    Public Shared Function GetBackendGUID(backendDb As String) As String
        Dim guid As String

        Using backendConn As New OleDbConnection(GetConnectionString(backendDb))
            Using cmd As New OleDbCommand
                backendConn.Open()
                cmd.Connection = backendConn
                cmd.CommandText = "SELECT GUID FROM z_tblVersionBE"
                ' ExecuteScalar reads only the first column of the first row, so if the table has
                ' several rows only the first row's GUID is returned.
                guid = Convert.ToString(cmd.ExecuteScalar())
                backendConn.Close()
            End Using
        End Using

        Return guid
    End Function

    Public Shared Sub SetBackendGUID(backendDb As String, GUID As String)
        Using backendConn As New OleDbConnection(GetConnectionString(backendDb))
            Using cmd As New OleDbCommand
                backendConn.Open()
                cmd.Connection = backendConn
                ' The UPDATE has no WHERE clause, so it sets every row. OleDb binds parameters by
                ' position, so the one parameter added below fills @GUID because of its order, not
                ' its name.
                cmd.CommandText = "UPDATE z_tblVersionBE SET [GUID] = @GUID"
                cmd.Parameters.Add(New OleDbParameter("GUID", GUID))
                cmd.ExecuteNonQuery()
                backendConn.Close()
            End Using
        End Using
    End Sub

    Public Shared Function GetBackendLastPath(backendDb As String) As String
        Dim p As String

        Using backendConn As New OleDbConnection(GetConnectionString(backendDb))
            Using cmd As New OleDbCommand
                backendConn.Open()
                cmd.Connection = backendConn
                cmd.CommandText = "SELECT LastPath FROM z_tblVersionBE"
                p = Convert.ToString(cmd.ExecuteScalar())
                backendConn.Close()
            End Using
        End Using

        Return p
    End Function

    Public Shared Sub SetBackendLastPath(backendDb As String, lastPath As String)
        Using backendConn As New OleDbConnection(GetConnectionString(backendDb))
            Using cmd As New OleDbCommand
                backendConn.Open()
                cmd.Connection = backendConn
                ' As in SetBackendGUID, every row is updated, and the single positional parameter
                ' supplies @LastPath.
                cmd.CommandText = "UPDATE z_tblVersionBE SET [LastPath] = @LastPath"
                cmd.Parameters.Add(New OleDbParameter("LastPath", lastPath))
                cmd.ExecuteNonQuery()
                backendConn.Close()
            End Using
        End Using
    End Sub

    Public Shared Sub CompactDatabase(database As String)
        Dim strPath As String = Path.GetDirectoryName(database)
        Dim strFileName As String = Path.GetFileNameWithoutExtension(database)
        Dim strExtensie As String = Path.GetExtension(database)
        ' For example, C:\db\data.accdb gives C:\db\data-compacted.accdb in the same folder.
        Dim compactedDb = My.Computer.FileSystem.CombinePath(strPath, strFileName & "-compacted" & strExtensie)

        ' A leftover file from an earlier run is removed first, so the compaction target path is
        ' free.
        If My.Computer.FileSystem.FileExists(compactedDb) Then
            My.Computer.FileSystem.DeleteFile(compactedDb)
        End If

        ' The DAO engine is created late-bound from its COM class ID instead of with New.
        Dim daoEngine As DAO.DBEngine = Activator.CreateInstance(Marshal.GetTypeFromCLSID(New Guid("CD7791B9-43FD-42C5-AE42-8DD2811F0419")))

        Try
            ' The original file is deleted only after compaction succeeds. If CompactDatabase
            ' throws, the original is left untouched and the exception is rethrown. The rename
            ' then gives the compacted copy the original file name.
            daoEngine.CompactDatabase(database, compactedDb)
            My.Computer.FileSystem.DeleteFile(database)
            My.Computer.FileSystem.RenameFile(compactedDb, Path.GetFileName(database))
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Function ExecuteSelect(database As String, queryText As String) As DataTable
        ' The reader is loaded fully into this table before the connection closes, so the returned
        ' table stays usable afterwards.
        Dim dt As New DataTable("tblSelect")

        Using conn As New OleDbConnection(GetConnectionString(database))
            conn.Open()

            Dim dr As OleDbDataReader

            Dim cmd As New OleDbCommand
            cmd.Connection = conn
            cmd.CommandText = queryText

            ' queryText is executed exactly as passed, with no parameters.
            dr = cmd.ExecuteReader()

            dt.Load(dr)

            conn.Close()
        End Using

        Return dt
    End Function

    Public Shared Function ExecuteInsertUpdate(database As String, queryText As String) As Integer
        Dim rowCount As Integer

        Using conn As New OleDbConnection(GetConnectionString(database))
            conn.Open()

            Dim cmd As New OleDbCommand
            cmd.Connection = conn
            cmd.CommandText = queryText

            ' The returned count is whatever ExecuteNonQuery reports for the statement.
            rowCount = cmd.ExecuteNonQuery()

            conn.Close()
        End Using

        Return rowCount
    End Function

    ''' <summary>
    ''' Restores an Image from the Database and writes to path.
    ''' First it Checks if the image existis in the specified path. If the image don't exists in the 
    ''' path, and the image data exists (ImageData &lt;&gt; DBNull.Value), it gets the image data from the DB.
    ''' </summary>
    ''' <param name="strDatabase">The path of the database.</param>
    ''' <param name="strFieldAttach">The attachment field name.</param>
    ''' <param name="strIDField">The table ID Field.</param>
    ''' <param name="varID">The table ID value.</param>
    ''' <param name="strFilePath">The path whre the image will be written.</param>
    ''' <param name="strAttachment">The image filter. Default is "*".e.g. "pdf", "*.pdf, "t*.pdf", ...</param>
    Public Shared Function RestoreBLOB(strDatabase As String, strTable As String, strFieldAttach As String, strIDField As String, varID As Object, strFilePath As String, Optional strAttachment As String = "*") As Boolean
        Dim rs As DAO.Recordset2 = Nothing
        Dim daoEngine As DAO.DBEngine = Activator.CreateInstance(Marshal.GetTypeFromCLSID(New Guid("CD7791B9-43FD-42C5-AE42-8DD2811F0419")))
        ' The database opened here is closed in the Finally block, whether the function returns
        ' True, returns False or throws.
        Dim db As DAO.Database = daoEngine.OpenDatabase(strDatabase)

        Try
            'If only one image in a Table note: Use DAO for this query OR ADO and join the tables. With ADO and without JOIN Statement, Access output shows NO Object!
            'To use ADO you need a Join Select and OleDbCommand.ExecuteScalar

            rs = db.OpenRecordset("SELECT [" & strFieldAttach & "].FileData, [" & strFieldAttach & "].FileName FROM " & strTable & _
            " WHERE [" & strIDField & "]=" & varID & " AND [" & strFieldAttach & "].FileName LIKE '" & Replace(strAttachment, "'", "''") & "'", DAO.RecordsetTypeEnum.dbOpenSnapshot)

            ' When no row or attachment matches, the miss is traced and False is returned, and no
            ' file is written.
            If rs.EOF Then
                TraceHelper.WriteTrace(String.Format("BLOB for table {0} not found!!", strTable), 0)
                Return False
            End If

            If FileIO.FileSystem.GetFileInfo(strFilePath).Exists Then My.Computer.FileSystem.DeleteFile(strFilePath)
            ' Fields(0) is FileData, and only the first matching attachment is saved. An existing
            ' file at strFilePath is deleted first, so SaveToFile writes to a free path.
            rs.Fields(0).SaveToFile(strFilePath)

            Return True
        Catch ex As Exception
            Throw
        Finally
            ' rs is still Nothing if OpenRecordset threw, so the recordset is closed only when it
            ' was opened.
            If Not rs Is Nothing Then
                rs.Close()
                rs = Nothing
            End If
            db.Close()
        End Try
    End Function

End Class
End Namespace
