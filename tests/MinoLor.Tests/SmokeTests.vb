Imports MinoLor.Data

Public Class SmokeTests
    <Fact>
    Public Sub SerialAndInsert()
        Dim lic As New Licence()
        Dim sn = lic.GetQuararexSerialNumber()
        Console.WriteLine("serial " & sn)
        Assert.True(sn > 0)
        Dim folder = NewFolder()
        Dim be = MakeDb(Path.Combine(folder, "be.accdb"), "backend")
        Using dm As New Backend.DataManager(be)
            Dim id = dm.InsertWork(New Dictionary(Of String, Object) From {{"dtTitle", "T"}, {"dtWidth", 12.5D}, {"dtDate", #2020-05-01#}})
            Assert.Equal(1, id)
        End Using
        Dim dt = DataUtility.ExecuteSelect(be, "SELECT * FROM tblWork")
        Assert.Equal(GetType(Decimal), dt.Columns("dtWidth").DataType)
        Assert.Equal(GetType(Integer), dt.Columns("ID").DataType)
        Assert.Equal(12.5D, dt.Rows(0)("dtWidth"))
        Assert.Equal(#2020-05-01#, dt.Rows(0)("dtDate"))
        Assert.Equal(1L, Scalar(be, "SELECT COUNT(*) FROM tblWorkPiece WHERE fiWork = 1"))
        Assert.Equal("C:\x\y", AppendFileName("C:\x", "y"))
        Assert.EndsWith("/Downloads", GetDownloadsPath())
    End Sub
End Class
