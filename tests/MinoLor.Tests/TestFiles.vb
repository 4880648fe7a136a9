Imports Mono.Data.Sqlite

''' <summary>
''' Access files for the tests, made from the SQL scripts that ship with QuadeRia.
''' </summary>
Friend Module TestFiles

    Friend ReadOnly DataFolder As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "src", "QuadeRia", "Data"))

    Friend Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "MinoLor.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Makes an Access file from a shipped script (backend, frontend, local).</summary>
    Friend Function MakeDb(file As String, script As String) As String
        Scalar(file, IO.File.ReadAllText(Path.Combine(DataFolder, script & ".sql")))
        Return file
    End Function

    ''' <summary>Runs SQL on the file itself, each ? taking the next value, and answers the first column of the first row.</summary>
    Friend Function Scalar(file As String, sql As String, ParamArray values() As Object) As Object
        Using connection As New SqliteConnection("Data Source=" & file & ";Version=3;")
            connection.Open()
            Using cmd = connection.CreateCommand()
                cmd.CommandText = sql
                For Each value In values
                    cmd.Parameters.Add(New SqliteParameter With {.Value = value})
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
