Imports Mono.Data.Sqlite

''' <summary>
''' Access files for the tests, made from the SQL scripts that ship with QuadeRia.
''' </summary>
Friend Module TestFiles

    Friend ReadOnly DataFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "002_QuadeRia", "src", "Data"))

    Friend Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "MinoLor.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Makes an Access file from a shipped script (backend, frontend, local) and more SQL.</summary>
    Friend Function MakeDb(file As String, script As String, Optional moreSql As String = "") As String
        Using connection As New SqliteConnection("Data Source=" & file & ";Version=3;")
            connection.Open()
            Using cmd = connection.CreateCommand()
                cmd.CommandText = IO.File.ReadAllText(Path.Combine(DataFolder, script & ".sql")) & moreSql
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return file
    End Function

    Friend Function Scalar(file As String, sql As String) As Object
        Using connection As New SqliteConnection("Data Source=" & file & ";Version=3;")
            connection.Open()
            Using cmd = connection.CreateCommand()
                cmd.CommandText = sql
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
