' Stand-in for the Access database engine's DAO library (Microsoft.Office.Interop.Access.Dao), a
' COM library that can't be had here. An Access file is a SQLite 3 file (see OleDb.vb); a linked
' table is a row of the front end's MSysObjects (Name, Connect), and an ATTACHMENT column holds one
' attachment's bytes. The file name an attachment was loaded from is kept in the file's table
' MSysAttachments (TableName, FieldName, RowId, FileName). Compiled into MinoLor where the OS is not
' Windows. Only the members the code calls.
Imports System.Collections
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.Microsoft.Office.Interop.Access.Dao

    Public Enum RecordsetTypeEnum
        dbOpenDynaset = 2
        dbOpenSnapshot = 4
    End Enum

    Public Enum DataTypeEnum
        dbAttachment = 101
    End Enum

    ''' <summary>DAO's engine, with its CLSID: MinoLor's Data.Marshal finds it by that.</summary>
    <Guid("CD7791B9-43FD-42C5-AE42-8DD2811F0419")>
    Public Class DBEngine
        Public Function OpenDatabase(name As String) As Database
            Return New Database(name)
        End Function

        ''' <summary>Writes a compacted copy of the source file to the target file.</summary>
        Public Sub CompactDatabase(srcName As String, dstName As String)
            Using connection = AccessFile.Open(srcName), cmd = connection.CreateCommand()
                cmd.CommandText = "VACUUM INTO ?"
                cmd.Parameters.Add(New SqliteParameter() With {.Value = AccessFile.NormalizePath(dstName)})
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Public Class Database
        Friend ReadOnly Connection As OleDbConnection

        Friend Sub New(name As String)
            Connection = New OleDbConnection("Data Source=" & name)
            Connection.Open()
        End Sub

        Public ReadOnly Property TableDefs As TableDefs
            Get
                Return New TableDefs(Me)
            End Get
        End Property

        ''' <summary>
        ''' The type argument is ignored and every recordset here can be edited, so a dbOpenSnapshot
        ''' recordset takes Edit and Update, whereas DAO refuses to update a snapshot.
        ''' </summary>
        Public Function OpenRecordset(name As String, Optional type As Object = Nothing) As Recordset
            ' The name always runs as SQL, so a bare table or query name is not wrapped in a
            ' SELECT here, though DAO opens either one directly.
            Return New Recordset2(Me, name)
        End Function

        Public Sub Close()
            Connection.Close()
        End Sub
    End Class

    Public Class TableDefs
        Implements IEnumerable

        Private ReadOnly _items As New List(Of TableDef)

        Friend Sub New(db As Database)
            Using cmd = db.Connection.Inner.CreateCommand()
                ' Tables named MSys... are left out here, while DAO's TableDefs also lists the
                ' system tables.
                cmd.CommandText = "SELECT name FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND name NOT LIKE 'MSys%'"
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        _items.Add(New TableDef(db, reader.GetString(0), ""))
                    End While
                End Using
            End Using
            For Each link In AccessFile.LinkedTables(db.Connection.Inner)
                _items.Add(New TableDef(db, link.Key, link.Value))
            Next
        End Sub

        Default Public ReadOnly Property Item(index As Object) As TableDef
            Get
                If TypeOf index Is String Then
                    Dim found = _items.Find(Function(t) String.Equals(t.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New COMException("Item not found in this collection.")
                    Return found
                End If
                Return _items(CInt(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class TableDef
        Private ReadOnly _db As Database
        Private _storedConnect As String

        Friend Sub New(db As Database, name As String, connect As String)
            _db = db
            Me.Name = name
            Me.Connect = connect
            _storedConnect = connect
        End Sub

        Public ReadOnly Property Name As String
        Public Property Connect As String

        ''' <summary>Stores the link in Connect; the linked file must hold the table.</summary>
        Public Sub RefreshLink()
            Dim path = AccessFile.LinkedPath(Connect)
            If path = "" OrElse Not IO.File.Exists(path) Then
                Throw New COMException("Could not find file '" & path & "'.")
            End If
            Using linked = AccessFile.Open(path)
                If Not AccessFile.TableExists(linked, "main", Name) Then
                    Throw New COMException("The Microsoft Access database engine could not find the object '" & Name & "'.")
                End If
            End Using
            If _storedConnect = Connect Then Return
            Using cmd = _db.Connection.Inner.CreateCommand()
                cmd.CommandText = "UPDATE main.MSysObjects SET Connect = ? WHERE Name = ? COLLATE NOCASE"
                cmd.Parameters.Add(New SqliteParameter() With {.Value = Connect})
                cmd.Parameters.Add(New SqliteParameter() With {.Value = Name})
                cmd.ExecuteNonQuery()
            End Using
            _storedConnect = Connect
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Dim result As New Fields(Me)
                Using cmd = _db.Connection.Inner.CreateCommand()
                    cmd.CommandText = "PRAGMA table_info([" & Name & "])"
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            result.Items.Add(New Field2(reader.GetString(1), reader.GetString(2)))
                        End While
                    End Using
                End Using
                Return result
            End Get
        End Property

        Public Function CreateField(name As String, type As Object) As Field2
            ' Every type other than dbAttachment becomes a TEXT column here, where DAO creates a
            ' field of the requested type.
            Return New Field2(name, If(CInt(type) = DataTypeEnum.dbAttachment, "ATTACHMENT", "TEXT"))
        End Function

        Friend Sub AddColumn(field As Field)
            Using cmd = _db.Connection.Inner.CreateCommand()
                cmd.CommandText = "ALTER TABLE [" & Name & "] ADD COLUMN [" & field.Name & "] " & field.DeclaredType
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Public Class Fields
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of Field2)
        Private ReadOnly _table As TableDef

        Friend Sub New(table As TableDef)
            _table = table
        End Sub

        Default Public ReadOnly Property Item(index As Object) As Field2
            Get
                If TypeOf index Is String Then
                    Dim found = Items.Find(Function(f) String.Equals(f.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New COMException("Item not found in this collection.")
                    Return found
                End If
                Return Items(CInt(index))
            End Get
        End Property

        Public Sub Append(field As Object)
            _table.AddColumn(CType(field, Field))
            Items.Add(CType(field, Field2))
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Field
        Friend ReadOnly DeclaredType As String
        Friend Recordset As Recordset
        Friend Ordinal As Integer

        Friend Sub New(name As String, declaredType As String)
            Me.Name = name
            Me.DeclaredType = declaredType
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>The current record's value; for an ATTACHMENT column a Recordset2 of its attachments.</summary>
        Public Property Value As Object
            Get
                ' A field taken from a TableDef has no recordset, so its value reads as Nothing
                ' here; DAO raises an invalid-operation error instead.
                Return If(Recordset Is Nothing, Nothing, Recordset.GetFieldValue(Ordinal))
            End Get
            Set(value As Object)
                Recordset.SetFieldValue(Ordinal, value)
            End Set
        End Property
    End Class

    Public Class Field2
        Inherits Field

        Friend Sub New(name As String, declaredType As String)
            MyBase.New(name, declaredType)
        End Sub

        Public Sub SaveToFile(fileName As String)
            ' WriteAllBytes replaces an existing file, whereas DAO's SaveToFile fails when the
            ' target file already exists.
            IO.File.WriteAllBytes(AccessFile.NormalizePath(fileName), CType(Value, Byte()))
        End Sub

        ''' <summary>Loads an attachment's FileData; its FileName, the field after it, takes the file's name.</summary>
        Public Sub LoadFromFile(fileName As String)
            Value = IO.File.ReadAllBytes(AccessFile.NormalizePath(fileName))
            Recordset.SetFieldValue(Ordinal + 1, IO.Path.GetFileName(AccessFile.NormalizePath(fileName)))
        End Sub
    End Class

    Public Class Recordset
        Private Shared ReadOnly SimpleSelect As New Regex("^\s*SELECT\s+(?<columns>.+?)\s+FROM\s+(?<table>\[[^\]]+\]|\w+)(?<rest>(\s+(WHERE|ORDER)\b.*)?\s*;?\s*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly AttachmentPart As New Regex("\[(?<field>\w+)\]\.(?<part>FileData|FileName)\b", RegexOptions.IgnoreCase)
        Private Shared ReadOnly LikePattern As New Regex("(?<=\bLIKE\s+')(?:[^']|'')*(?=')", RegexOptions.IgnoreCase)

        Private ReadOnly _columns As New List(Of String)
        Private ReadOnly _types As New List(Of String)
        Private ReadOnly _rows As New List(Of Object())
        Private ReadOnly _rowIds As New List(Of Object)
        Private ReadOnly _children As New Dictionary(Of Integer, Recordset2)
        Private ReadOnly _db As Database
        Private ReadOnly _table As String
        Private ReadOnly _parent As Recordset
        Private ReadOnly _parentOrdinal As Integer
        Private ReadOnly _fileNames As New Dictionary(Of Integer, Object)
        Private _position As Integer
        Private _editing As Object()

        ''' <summary>
        ''' Reads the rows of a query; a query on one table keeps each row's rowid for Update, and can
        ''' name an attachment's [field].FileData and [field].FileName. LIKE takes Access's * and ? wildcards.
        ''' </summary>
        Friend Sub New(db As Database, sql As String)
            _db = db
            Dim parameters As New List(Of Object)
            ' Access reads [*] and [?] as a literal asterisk or question mark. Here the character
            ' inside the brackets becomes a wildcard as well, and SQLite's LIKE gives brackets no
            ' special meaning.
            sql = LikePattern.Replace(sql, Function(p) p.Value.Replace("*"c, "%"c).Replace("?"c, "_"c))
            Dim m = SimpleSelect.Match(sql)
            If m.Success Then
                _table = m.Groups("table").Value
                Dim part As MatchEvaluator =
                    Function(f)
                        Dim field = f.Groups("field").Value
                        Dim name = If(f.Index < m.Groups("columns").Length, " AS [" & field & "." & f.Groups("part").Value & "]", "")
                        If f.Groups("part").Value.ToUpperInvariant() = "FILEDATA" Then Return "[" & field & "]" & name
                        If Not AccessFile.TableExists(db.Connection.Inner, "main", "MSysAttachments") Then Return "NULL" & name
                        parameters.AddRange({_table.Trim("["c, "]"c), field})
                        Return "(SELECT FileName FROM main.MSysAttachments WHERE TableName = @table AND FieldName = @field AND RowId = " & _table & ".rowid)" & name
                    End Function
                sql = "SELECT rowid, " & AttachmentPart.Replace(m.Groups("columns").Value & " FROM " & _table & m.Groups("rest").Value, part)
            End If
            Using cmd As New OleDbCommand(sql, db.Connection)
                For Each value In parameters
                    cmd.Parameters.Add(New OleDbParameter() With {.Value = value})
                Next
                Using reader = cmd.ExecuteReader()
                    Dim first = If(_table Is Nothing, 0, 1)
                    For i = first To reader.FieldCount - 1
                        _columns.Add(reader.GetName(i))
                        ' An attachment's FileData is its bytes, not a recordset of attachments.
                        _types.Add(If(reader.GetName(i).EndsWith(".FileData"), "ATTACHMENT_DATA", reader.GetDataTypeName(i).ToUpperInvariant()))
                    Next
                    While reader.Read()
                        Dim row(_columns.Count - 1) As Object
                        For i = 0 To _columns.Count - 1
                            row(i) = reader.GetValue(i + first)
                        Next
                        _rows.Add(row)
                        _rowIds.Add(If(_table Is Nothing, Nothing, reader.GetValue(0)))
                    End While
                End Using
            End Using
        End Sub

        ''' <summary>The attachments of one ATTACHMENT value: one record (FileData, FileName) or none.</summary>
        Friend Sub New(parent As Recordset, parentOrdinal As Integer, data As Object)
            _parent = parent
            _parentOrdinal = parentOrdinal
            _columns.AddRange({"FileData", "FileName"})
            _types.AddRange({"ATTACHMENT_DATA", "TEXT"})
            ' One ATTACHMENT value holds at most one attachment here, while an Access attachment
            ' field can hold several files in one record.
            If TypeOf data Is Byte() Then _rows.Add({data, DBNull.Value})
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return _position >= _rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Dim result As New Fields(Nothing)
                For i = 0 To _columns.Count - 1
                    result.Items.Add(New Field2(_columns(i), _types(i)) With {.Recordset = Me, .Ordinal = i})
                Next
                Return result
            End Get
        End Property

        Public Sub Edit()
            If EOF Then Throw New COMException("No current record.")
            _editing = CType(_rows(_position).Clone(), Object())
        End Sub

        Public Sub AddNew()
            _rows.Add(New Object(_columns.Count - 1) {})
            _rowIds.Add(Nothing)
            _position = _rows.Count - 1
            _editing = CType(_rows(_position).Clone(), Object())
        End Sub

        ''' <summary>Writes the edited record: an attachment into its parent record, a row into its table.</summary>
        Public Sub Update()
            If _editing Is Nothing Then Throw New COMException("Update or CancelUpdate without AddNew or Edit.")
            If _parent IsNot Nothing Then
                _parent.SetFieldValue(_parentOrdinal, _editing(0))
                _parent._fileNames(_parentOrdinal) = _editing(1)
            Else
                ' A record added with AddNew has no rowid, so Update refuses it. This stub never
                ' inserts rows, unlike DAO, where AddNew followed by Update appends a record.
                If _table Is Nothing OrElse _rowIds(_position) Is Nothing Then Throw New COMException("Operation is not supported for this type of object.")
                For i = 0 To _columns.Count - 1
                    If Object.Equals(_editing(i), _rows(_position)(i)) Then Continue For
                    Using cmd = _db.Connection.Inner.CreateCommand()
                        cmd.CommandText = "UPDATE " & _table & " SET [" & _columns(i) & "] = ? WHERE rowid = ?"
                        cmd.Parameters.Add(New SqliteParameter() With {.Value = AccessFile.ToStorage(_editing(i))})
                        cmd.Parameters.Add(New SqliteParameter() With {.Value = _rowIds(_position)})
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                For Each fileName In _fileNames
                    StoreFileName(_columns(fileName.Key), fileName.Value)
                Next
                _fileNames.Clear()
            End If
            _rows(_position) = _editing
            _editing = Nothing
        End Sub

        ''' <summary>Keeps the name of the file that the current record's attachment in a field was loaded from.</summary>
        Private Sub StoreFileName(field As String, fileName As Object)
            Using cmd = _db.Connection.Inner.CreateCommand()
                cmd.CommandText = "CREATE TABLE IF NOT EXISTS main.MSysAttachments (TableName TEXT COLLATE NOCASE, FieldName TEXT COLLATE NOCASE, RowId INTEGER, FileName TEXT, PRIMARY KEY (TableName, FieldName, RowId))"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT OR REPLACE INTO main.MSysAttachments VALUES (?, ?, ?, ?)"
                For Each value In {_table.Trim("["c, "]"c), field, _rowIds(_position), AccessFile.ToStorage(fileName)}
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = value})
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            _rows.Clear()
        End Sub

        Friend Function GetFieldValue(ordinal As Integer) As Object
            If EOF Then Throw New COMException("No current record.")
            Dim row = If(_editing, _rows(_position))
            If _types(ordinal) = "ATTACHMENT" Then
                If Not _children.ContainsKey(_position) Then _children(_position) = New Recordset2(Me, ordinal, row(ordinal))
                Return _children(_position)
            End If
            Return row(ordinal)
        End Function

        Friend Sub SetFieldValue(ordinal As Integer, value As Object)
            If _editing Is Nothing Then Throw New COMException("Update or CancelUpdate without AddNew or Edit.")
            _editing(ordinal) = value
        End Sub
    End Class

    Public Class Recordset2
        Inherits Recordset

        Friend Sub New(db As Database, sql As String)
            MyBase.New(db, sql)
        End Sub

        Friend Sub New(parent As Recordset, parentOrdinal As Integer, data As Object)
            MyBase.New(parent, parentOrdinal, data)
        End Sub
    End Class

End Namespace
