Imports System.Data.OleDb
Imports System.Globalization

Namespace Data.Local
''' <summary>
''' The local settings file (quararexlocal.accdb): settings in tblSetting, recently used backends
''' in tblLastBackend. Each call opens and closes its own connection.
''' </summary>
Public Class LocalDb
    Implements IDisposable

    Private ReadOnly _database As String
    Private Shared ReadOnly DateFormat As New CultureInfo("en-US")

    Public Sub New(localDatabase As String)
        _database = localDatabase
    End Sub

    Private Function Execute(sql As String, ParamArray values() As Object) As Object
        Using conn As New OleDbConnection(DataUtility.GetConnectionString(_database))
            conn.Open()
            Using cmd As New OleDbCommand(sql, conn)
                For Each value In values
                    cmd.Parameters.Add(New OleDbParameter("p" & cmd.Parameters.Count, value))
                Next
                If sql.StartsWith("SELECT") Then Return cmd.ExecuteScalar()
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The value of a setting; Nothing when there is no such setting.
    ''' </summary>
    Public Function GetSettingValue(name As String) As String
        Dim value = Execute("SELECT dtValue FROM tblSetting WHERE dtName = @Name", name)
        Return If(value Is Nothing, Nothing, value.ToString())
    End Function

    ''' <summary>
    ''' Adds a setting unless one of that name exists.
    ''' </summary>
    Public Sub InsertSetting(name As String, type As String, value As String, description As String)
        If GetSettingValue(name) IsNot Nothing Then Return
        Execute("INSERT INTO tblSetting (dtName, dtType, dtValue, dtDescription) VALUES (@Name, @Type, @Value, @Description)",
                name, type, value, description)
    End Sub

    ''' <summary>
    ''' Sets a setting's value, adding the setting when there is none of that name.
    ''' </summary>
    Public Sub SetSettingValue(name As String, value As String)
        If CInt(Execute("UPDATE tblSetting SET dtValue = @Value WHERE dtName = @Name", value, name)) = 0 Then
            InsertSetting(name, "string", value, String.Empty)
        End If
    End Sub

    Public Function GetSettingValueDate(name As String) As Date
        Return Date.Parse(GetSettingValue(name), DateFormat)
    End Function

    Public Sub SetSettingValueDate(name As String, value As Date)
        SetSettingValue(name, value.ToString(DateFormat))
    End Sub

    Public Function GetLicenceKey() As String
        Return GetSettingValue(LS_LICENCEKEY)
    End Function

    Public Function GetLicenceKeyBlacklisted() As Boolean
        Return GetSettingValue(LS_LICENCEKEY_BLACKLISTED) = "1"
    End Function

    ''' <summary>
    ''' Puts a backend at the top of the recently used ones.
    ''' </summary>
    Public Sub InsertLastBackend(path As String)
        Execute("DELETE FROM tblLastBackend WHERE dtPath = @Path", path)
        Execute("INSERT INTO tblLastBackend (dtPath) VALUES (@Path)", path)
    End Sub

    ''' <summary>
    ''' The recently used backends, newest first.
    ''' </summary>
    Public Function GetLastBackends() As List(Of String)
        Return DataUtility.ExecuteSelect(_database, "SELECT dtPath FROM tblLastBackend ORDER BY ID DESC").
            AsEnumerable().Select(Function(row) row.Field(Of String)("dtPath")).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
End Namespace
