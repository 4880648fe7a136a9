' Stand-in for the Access database engine's OLE DB provider (System.Data.OleDb with ACE), which
' can't be had here: an Access file is a SQLite 3 file, and the work is handed to SQLite through
' Mono.Data.Sqlite. Compiled into MinoLor where the OS is not Windows. Only the members the code calls.
Imports System.Collections
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        SmallInt = 2
        [Integer] = 3
        [Date] = 7
        [Boolean] = 11
        WChar = 130
        Numeric = 131
        VarChar = 200
    End Enum

    Public Class OleDbConnection
        Inherits DbConnection

        Private _connectionString As String
        Private _inner As SqliteConnection

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Only Data Source is read from the connection string, and Provider and every other
        ''' keyword are ignored here. The real OleDbConnection needs a Provider keyword and rejects
        ''' a string without one.
        ''' </summary>
        Public Sub New(connectionString As String)
            _connectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                _connectionString = value
            End Set
        End Property

        ''' <summary>The file named by Data Source, with a backslash read as a slash.</summary>
        Public Overrides ReadOnly Property DataSource As String
            Get
                Dim m = Regex.Match(If(_connectionString, ""), "Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase)
                Return If(m.Success, AccessFile.NormalizePath(m.Groups(1).Value.Trim()), "")
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This fixed version string comes back even while the connection is closed. The
                ' real OleDbConnection reports the provider's version and throws when the
                ' connection is closed.
                Return "12.0"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(_inner Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Friend ReadOnly Property Inner As SqliteConnection
            Get
                If _inner Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
                Return _inner
            End Get
        End Property

        Friend Property CurrentTransaction As OleDbTransaction

        Public Overrides Sub Open()
            If _inner IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            ' A missing file raises FileNotFoundException here, where the real provider reports an
            ' OleDbException.
            _inner = AccessFile.Open(DataSource)
            AccessFile.AttachLinkedFiles(_inner)
        End Sub

        Public Overrides Sub Close()
            If _inner IsNot Nothing Then
                _inner.Close()
                _inner.Dispose()
                _inner = Nothing
            End If
            CurrentTransaction = Nothing
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return CType(BeginDbTransaction(IsolationLevel.ReadCommitted), OleDbTransaction)
        End Function

        ''' <summary>
        ''' The requested isolation level is ignored and the transaction always reports
        ''' ReadCommitted, unlike OleDb, which passes the level to the provider.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            CurrentTransaction = New OleDbTransaction(Me, Inner.BeginTransaction())
            Return CurrentTransaction
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand() With {.Connection = Me}
        End Function
    End Class

    Public Class OleDbTransaction
        Inherits DbTransaction

        Private ReadOnly _connection As OleDbConnection
        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(connection As OleDbConnection, inner As SqliteTransaction)
            _connection = connection
            Me.Inner = inner
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return IsolationLevel.ReadCommitted
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
            _connection.CurrentTransaction = Nothing
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
            _connection.CurrentTransaction = Nothing
        End Sub
    End Class

    Public Class OleDbCommand
        Inherits DbCommand

        Private ReadOnly _parameters As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection, transaction As OleDbTransaction)
            Me.New(cmdText, connection)
            Me.Transaction = transaction
        End Sub

        Public Overrides Property CommandText As String
        ''' <summary>
        ''' CommandTimeout is stored but never applied to the SQLite command. CommandType is ignored
        ''' as well, so text marked StoredProcedure or TableDirect still runs as plain SQL.
        ''' </summary>
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None
        Public Shadows Property Connection As OleDbConnection
        Public Shadows Property Transaction As OleDbTransaction

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Connection
            End Get
            Set(value As DbConnection)
                Connection = CType(value, OleDbConnection)
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return Transaction
            End Get
            Set(value As DbTransaction)
                Transaction = CType(value, OleDbTransaction)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        ''' <summary>
        ''' Cancel and Prepare do nothing in this stub, while the real command asks the provider to
        ''' cancel or to prepare the statement.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        ''' <summary>
        ''' The command as SQLite takes it: each @name placeholder becomes ?, bound by position to
        ''' the next parameter, and @@IDENTITY the last ID inserted on the connection.
        ''' </summary>
        Private Function CreateInner() As SqliteCommand
            If Connection Is Nothing Then Throw New InvalidOperationException("The command has no connection.")
            Dim inner = Connection.Inner.CreateCommand()
            inner.CommandText = AccessFile.TranslateSql(CommandText)
            ' A command without its own Transaction joins the connection's open one. The real
            ' OleDbCommand throws InvalidOperationException when its connection has a pending
            ' transaction and Transaction is not set.
            Dim tx = If(Transaction, Connection.CurrentTransaction)
            If tx IsNot Nothing Then inner.Transaction = tx.Inner
            For Each p As OleDbParameter In _parameters
                inner.Parameters.Add(New SqliteParameter() With {.Value = AccessFile.ToStorage(p.Value)})
            Next
            Return inner
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using inner = CreateInner()
                Return inner.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using reader = ExecuteReader()
                If reader.Read() AndAlso reader.FieldCount > 0 Then Return reader.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return CType(ExecuteDbDataReader(CommandBehavior.Default), OleDbDataReader)
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Dim inner = CreateInner()
            ' CloseConnection is removed from the behavior, so closing the reader leaves the
            ' connection open, unlike the real provider.
            Return New OleDbDataReader(inner, inner.ExecuteReader(behavior And Not CommandBehavior.CloseConnection))
        End Function
    End Class

    Public Class OleDbParameter
        Inherits DbParameter

        Private _oleDbType As OleDbType = OleDbType.VarChar

        Public Sub New()
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Sub New(name As String, dataType As OleDbType)
            ParameterName = name
            OleDbType = dataType
        End Sub

        Public Sub New(name As String, dataType As OleDbType, size As Integer, srcColumn As String)
            Me.New(name, dataType)
            Me.Size = size
            SourceColumn = srcColumn
        End Sub

        ''' <summary>
        ''' OleDbType is only stored here: it neither changes DbType nor affects binding, since
        ''' values are converted by their .NET type in ToStorage. The real parameter keeps OleDbType
        ''' and DbType in step.
        ''' </summary>
        Public Property OleDbType As OleDbType
            Get
                Return _oleDbType
            End Get
            Set(value As OleDbType)
                _oleDbType = value
            End Set
        End Property

        Public Overrides Property DbType As DbType = DbType.String
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.String
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _items As New List(Of OleDbParameter)

        Public Overloads Function Add(value As OleDbParameter) As OleDbParameter
            _items.Add(value)
            Return value
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overrides Function Add(value As Object) As Integer
            _items.Add(CType(value, OleDbParameter))
            Return _items.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each v In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            _items.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return _items.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_items, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _items
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _items.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _items(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return _items(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return _items.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return _items.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _items.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            _items.Remove(CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            _items.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            _items.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _items(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _items(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub
    End Class

    ''' <summary>Reads SQLite's rows with the types Access reports for the declared column types.</summary>
    Public Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _command As SqliteCommand
        Private ReadOnly _inner As SqliteDataReader

        Friend Sub New(command As SqliteCommand, inner As SqliteDataReader)
            _command = command
            _inner = inner
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _inner.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _inner.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _inner.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _inner.RecordsAffected
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Sub Close()
            If Not _inner.IsClosed Then _inner.Close()
            _command.Dispose()
        End Sub

        Public Overrides Function Read() As Boolean
            Return _inner.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return _inner.NextResult()
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return _inner.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Return _inner.GetOrdinal(name)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return _inner.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Dim t = AccessFile.TypeOfDeclared(GetDataTypeName(ordinal))
            If t IsNot Nothing Then Return t
            t = _inner.GetFieldType(ordinal)
            Return If(t Is GetType(Long), GetType(Integer), t)
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Dim raw = _inner.GetValue(ordinal)
            If raw Is Nothing OrElse TypeOf raw Is DBNull Then Return DBNull.Value
            Return AccessFile.FromStorage(raw, GetFieldType(ordinal))
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n = Math.Min(values.Length, FieldCount)
            For i = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return _inner.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Dim schema = _inner.GetSchemaTable().Copy()
            For Each col As DataColumn In schema.Columns
                col.ReadOnly = False
            Next
            For Each row As DataRow In schema.Rows
                Dim ordinal = CInt(row("ColumnOrdinal"))
                row("DataType") = GetFieldType(ordinal)
                If schema.Columns.Contains("IsReadOnly") Then row("IsReadOnly") = False
            Next
            Return schema
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return CBool(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return CByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return CChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return CDate(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return CDec(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return CDbl(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return CSng(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return New Guid(GetValue(ordinal).ToString())
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return CShort(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return CInt(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return CLng(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return GetValue(ordinal).ToString()
        End Function
    End Class

    Public Delegate Sub OleDbRowUpdatedEventHandler(sender As Object, e As OleDbRowUpdatedEventArgs)

    Public Class OleDbRowUpdatedEventArgs
        Inherits RowUpdatedEventArgs

        Public Sub New(dataRow As DataRow, command As IDbCommand, statementType As StatementType, tableMapping As DataTableMapping)
            MyBase.New(dataRow, command, statementType, tableMapping)
        End Sub

        Public Shadows ReadOnly Property Command As OleDbCommand
            Get
                Return CType(MyBase.Command, OleDbCommand)
            End Get
        End Property
    End Class

    Public Class OleDbDataAdapter
        Inherits DbDataAdapter

        ''' <summary>
        ''' Only RowUpdated is declared here, while the real OleDbDataAdapter also raises
        ''' RowUpdating.
        ''' </summary>
        Public Event RowUpdated As OleDbRowUpdatedEventHandler

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return CType(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Public Shadows Property InsertCommand As OleDbCommand
            Get
                Return CType(MyBase.InsertCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.InsertCommand = value
            End Set
        End Property

        Protected Overrides Function CreateRowUpdatedEvent(dataRow As DataRow, command As IDbCommand, statementType As StatementType, tableMapping As DataTableMapping) As RowUpdatedEventArgs
            Return New OleDbRowUpdatedEventArgs(dataRow, command, statementType, tableMapping)
        End Function

        Protected Overrides Sub OnRowUpdated(value As RowUpdatedEventArgs)
            RaiseEvent RowUpdated(Me, CType(value, OleDbRowUpdatedEventArgs))
        End Sub
    End Class

    ''' <summary>What the OLE DB and DAO stand-ins share: files, SQL and the types Access reports.</summary>
    Friend Module AccessFile

        Friend Function NormalizePath(path As String) As String
            Return path.Replace("\"c, "/"c)
        End Function

        Friend Function Open(path As String) As SqliteConnection
            path = NormalizePath(path)
            If Not IO.File.Exists(path) Then
                Throw New IO.FileNotFoundException("Could not find file '" & path & "'.", path)
            End If
            Dim connection As New SqliteConnection("Data Source=" & path & ";Version=3;")
            connection.Open()
            Return connection
        End Function

        Friend Function TableExists(connection As SqliteConnection, schema As String, table As String) As Boolean
            Using cmd = connection.CreateCommand()
                cmd.CommandText = "SELECT COUNT(*) FROM " & schema & ".sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE"
                cmd.Parameters.Add(New SqliteParameter() With {.Value = table})
                Return CLng(cmd.ExecuteScalar()) > 0
            End Using
        End Function

        ''' <summary>The linked tables of a front end: MSysObjects' Name and Connect (";DATABASE=path").</summary>
        Friend Function LinkedTables(connection As SqliteConnection) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If Not TableExists(connection, "main", "MSysObjects") Then Return result
            Using cmd = connection.CreateCommand()
                cmd.CommandText = "SELECT Name, Connect FROM main.MSysObjects WHERE Connect IS NOT NULL AND Connect <> ''"
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        result(reader.GetString(0)) = reader.GetString(1)
                    End While
                End Using
            End Using
            Return result
        End Function

        Friend Function LinkedPath(connect As String) As String
            Dim m = Regex.Match(If(connect, ""), ";DATABASE=(.*)$", RegexOptions.IgnoreCase)
            Return If(m.Success, NormalizePath(m.Groups(1).Value.Trim()), "")
        End Function

        ''' <summary>Attaches each linked file that exists, so that SQL reaches the linked tables.</summary>
        Friend Sub AttachLinkedFiles(connection As SqliteConnection)
            Dim attached As New List(Of String)
            For Each link In LinkedTables(connection).Values
                Dim path = LinkedPath(link)
                If path = "" OrElse Not IO.File.Exists(path) OrElse attached.Contains(path) Then Continue For
                Using cmd = connection.CreateCommand()
                    cmd.CommandText = "ATTACH DATABASE ? AS linked" & attached.Count
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = path})
                    cmd.ExecuteNonQuery()
                End Using
                attached.Add(path)
            Next
        End Sub

        ''' <summary>
        ''' Access SQL as SQLite takes it: @@IDENTITY is the last ID inserted, and each @name
        ''' placeholder outside a string literal becomes a positional ?.
        ''' </summary>
        Friend Function TranslateSql(sql As String) As String
            ' Only @@IDENTITY and @name placeholders are rewritten. Other Access SQL, such as
            ' #date# literals or & between strings, reaches SQLite unchanged.
            Dim result As New StringBuilder()
            Dim i = 0
            While i < sql.Length
                Dim c = sql(i)
                If c = "'"c OrElse c = """"c Then
                    Dim close = sql.IndexOf(c, i + 1)
                    If close < 0 Then close = sql.Length - 1
                    result.Append(sql, i, close - i + 1)
                    i = close + 1
                ElseIf String.Compare(sql, i, "@@IDENTITY", 0, 10, StringComparison.OrdinalIgnoreCase) = 0 Then
                    result.Append("last_insert_rowid()")
                    i += 10
                ElseIf c = "@"c Then
                    Dim j = i + 1
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c)
                        j += 1
                    End While
                    result.Append("?"c)
                    i = j
                Else
                    result.Append(c)
                    i += 1
                End If
            End While
            Return result.ToString()
        End Function

        ''' <summary>The .NET type Access reports for a declared column type; Nothing for an expression.</summary>
        Friend Function TypeOfDeclared(declared As String) As Type
            Dim t = If(declared, "").ToUpperInvariant()
            If t = "" Then Return Nothing
            If t.Contains("SMALLINT") OrElse t.Contains("SHORT") Then Return GetType(Short)
            If t.Contains("BYTE") OrElse t.Contains("TINYINT") Then Return GetType(Byte)
            If t.Contains("INT") OrElse t.Contains("LONG") OrElse t.Contains("COUNTER") Then Return GetType(Integer)
            If t.Contains("DEC") OrElse t.Contains("NUMERIC") OrElse t.Contains("CURRENCY") OrElse t.Contains("MONEY") Then Return GetType(Decimal)
            ' SINGLE and REAL columns are reported as Double here, while the real provider gives
            ' Single for an Access Single column.
            If t.Contains("DOUBLE") OrElse t.Contains("FLOAT") OrElse t.Contains("REAL") OrElse t.Contains("SINGLE") Then Return GetType(Double)
            If t.Contains("DATE") OrElse t.Contains("TIME") Then Return GetType(Date)
            If t.Contains("YESNO") OrElse t.Contains("BIT") OrElse t.Contains("BOOL") Then Return GetType(Boolean)
            If t.Contains("ATTACHMENT") OrElse t.Contains("BLOB") OrElse t.Contains("BINARY") OrElse t.Contains("OLE") Then Return GetType(Byte())
            Return GetType(String)
        End Function

        Friend Function FromStorage(raw As Object, target As Type) As Object
            If target Is Nothing OrElse target.IsInstanceOfType(raw) Then Return raw
            Try
                If target Is GetType(Date) AndAlso TypeOf raw Is String Then
                    Return Date.Parse(CStr(raw), CultureInfo.InvariantCulture)
                End If
                If target Is GetType(String) AndAlso TypeOf raw Is Byte() Then Return Encoding.UTF8.GetString(CType(raw, Byte()))
                If target Is GetType(Byte()) Then Return raw
                Return Convert.ChangeType(raw, target, CultureInfo.InvariantCulture)
            Catch ex As FormatException
                Return raw
            Catch ex As InvalidCastException
                Return raw
            End Try
        End Function

        ''' <summary>A parameter's value as SQLite stores it.</summary>
        Friend Function ToStorage(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            ' True is stored as 1 here, while Access stores a Yes/No True as -1, so SQL that
            ' compares such a column with -1 finds no match.
            If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
            If TypeOf value Is Decimal Then Return CDbl(value)
            If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            Return value
        End Function
    End Module

End Namespace
