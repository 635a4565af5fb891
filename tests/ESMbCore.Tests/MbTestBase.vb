''' <summary>Each test gets its own database folder, removed after it.</summary>
Public MustInherit Class MbTestBase
    Implements IDisposable
    ''' <summary>
    ''' Each test's connection, with server set to a new folder under the temp path and db set to
    ''' ESMb.
    ''' </summary>
    Protected ReadOnly cs As CESType_ConnState

    Protected Sub New()
        ' The "N" format gives the GUID as 32 hex digits without dashes, so the folder name is
        ' plain and unique per test.
        cs.server = Path.Combine(Path.GetTempPath(), "esmb-" & Guid.NewGuid().ToString("N"))
        cs.db = "ESMb"
        Directory.CreateDirectory(cs.server)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes recursively, taking everything the database wrote into the folder.
        Directory.Delete(cs.server, True)
    End Sub

    ''' <summary>Template rtId with sheets 1 (readable) and 2 (not), two fields each, saved.</summary>
    Protected Function SaveTemplate(ByVal rtId As String, ByVal title As String) As EsMbTmp
        Dim tmp As New EsMbTmp(cs)
        tmp.Init(rtId, title, "spec", "desc")
        Assert.True(tmp.Save(), tmp.errDescription)
        For s As Integer = 1 To 2
            ' For "RT1", Substring(2) gives "1", so the sheet ids are 11 and 12 and the field ids
            ' are 111, 112, 121 and 122. sortNo 3 - s puts sheet 12 first.
            Dim t As EsMbTable = tmp.tables.NewTable(Val(rtId.Substring(2)) * 10 + s)
            t.title = "Sheet" & s
            t.sortNo = 3 - s
            t.r = If(s = 1, 1, 0)
            For f As Integer = 1 To 2
                With t.fields.NewField(t.rttId * 10 + f)
                    .title = "F" & f
                    .sortNo = f
                    .r = If(f = 1, 1, 0)
                End With
            Next
        Next
        Assert.True(tmp.tables.Save(rtId), tmp.tables.errDescription)
        Return tmp
    End Function

    Protected Function SaveFunc(ByVal no As String, ByVal name As String, Optional ByVal rtId As String = "") As EsMbFunc
        Dim f As New EsMbFunc(cs)
        ' The fourth argument is 1 when no template is given and 0 otherwise.
        f.Init(0, no, name, If(rtId = "", 1, 0), rtId, EsMbConst.Enum_FuncOpType.fill)
        Assert.True(f.Save(), f.errDescription)
        Return f
    End Function

    Protected Function Scalar(ByVal sql As String) As Object
        ' Returns the first column of the first row of the query.
        Return DBPubClass.CreateDBA(cs).ExecQuery(sql, New cESParams).fields(0)
    End Function
End Class
