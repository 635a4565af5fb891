''' <summary>
''' Checks EsMbTmp and its sheet and field lists on the database MbTestBase makes per test, using
''' SaveTemplate's RT1 layout. That layout has sheets 11 and 12 with sortNo 2 and 1, fields 111,
''' 112, 121 and 122, and only sheet 11 and the first field of each sheet readable. The tests cover
''' saving, saving the sheets again, reading in sort order, reading with the "r" flag, and failed
''' reads.
''' </summary>
Public Class EsMbTmpTests
    Inherits MbTestBase

    <Fact>
    Public Sub SaveStoresTemplateWithEverySheetAndField()
        SaveTemplate("RT1", "Order form")
        Assert.Equal("Order form", Scalar("select Title from ES_MbTmp where RtId='RT1'"))
        ' The ordered subquery makes group_concat give "11,12" whatever order the rows were stored
        ' in.
        Assert.Equal("11,12", Scalar("select group_concat(RttId) from (select RttId from ES_MbRTTS order by RttId)"))
        Assert.Equal(4L, Scalar("select count(*) from ES_MbRTFS"))
    End Sub

    <Fact>
    Public Sub SaveAgainReplacesTheSheets()
        Dim tmp As EsMbTmp = SaveTemplate("RT1", "Order form")
        ' Saving the sheets again keeps only the sheets left in the list and their two fields.
        tmp.tables.Remove(0)
        Assert.True(tmp.tables.Save("RT1"), tmp.tables.errDescription)
        Assert.Equal(1L, Scalar("select count(*) from ES_MbRTTS"))
        Assert.Equal(2L, Scalar("select count(*) from ES_MbRTFS"))
    End Sub

    <Fact>
    Public Sub ReadGivesTemplateWithSheetsInOrder()
        SaveTemplate("RT1", "Order form")
        Dim tmp As New EsMbTmp(cs)
        Assert.True(tmp.GetOne("RT1"), tmp.errDescription)
        Assert.Equal("spec", tmp.indexSpec)
        ' Sheets come in sortNo order, so sheet 12 (sortNo 1) comes before sheet 11 (sortNo 2).
        Assert.Equal({12, 11}, tmp.tables.list.Select(Function(t) t.rttId))
        Assert.Equal({"F1", "F2"}, tmp.tables(0).fields.list.Select(Function(f) f.title))
        Assert.NotNull(tmp.tables(1).fields.FindByKey(112))
    End Sub

    <Fact>
    Public Sub ReadForReadingKeepsReadableSheetsAndFields()
        SaveTemplate("RT1", "Order form")
        Dim tmp As New EsMbTmp(cs)
        Assert.True(tmp.GetOne("RT1", "r"), tmp.errDescription)
        Assert.Equal(1, tmp.tables.count)
        ' With "r" only sheet 11 is kept, and of its fields only 111.
        Assert.Equal(111, tmp.tables(0).fields(0).rtfId)
        Assert.Equal(1, tmp.tables(0).fields.count)
    End Sub

    <Fact>
    Public Sub ReadFailsForMissingTemplateOrBadFlag()
        SaveTemplate("RT1", "Order form")
        Dim tmp As New EsMbTmp(cs)
        Assert.False(tmp.GetOne("RT9"))
        Assert.Equal(21100, tmp.errNumber)
        Assert.NotEmpty(tmp.errDescription)
        Assert.False(tmp.GetOne("RT1", "x"))
        ' An unknown flag such as "x" fails with 21001, while an unknown template gives 21100.
        Assert.Equal(21001, tmp.errNumber)
    End Sub
End Class
