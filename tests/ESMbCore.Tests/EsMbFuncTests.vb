''' <summary>
''' Checks EsMbFunc and EsMbFuncs against a database that MbTestBase creates fresh for each test.
''' Rows are made through SaveFunc and read back through Scalar, so results are checked against the
''' stored ES_MbFunc rows and not just the object. Save inserts a new function with ids counted from
''' 1 and version 1, and it updates a loaded or already saved function instead of inserting again.
''' The remaining tests cover reads by id or name, RecommandNo, CheckUnique, the lists, and Delete.
''' Failures are reported as a False or code return plus errNumber and errDescription.
''' </summary>
Public Class EsMbFuncTests
    Inherits MbTestBase

    <Fact>
    Public Sub CreateStoresFunctionsUnderNewIds()
        Dim a As EsMbFunc = SaveFunc("FN001", "Orders")
        Dim b As EsMbFunc = SaveFunc("FN002", "Invoices")
        ' Ids 1 and 2 are certain only because each test starts with an empty table.
        Assert.Equal(1, a.funcId)
        Assert.Equal(2, b.funcId)
        Assert.Equal(1, a.version)
        Assert.Equal("Invoices", Scalar("select FuncName from ES_MbFunc where FuncId=2"))
    End Sub

    <Fact>
    Public Sub ReadByNameGivesStoredFunctionAndTemplateTitle()
        SaveTemplate("RT1", "Order form")
        SaveFunc("FN001", "Orders", "RT1")
        Dim f As New EsMbFunc(cs)
        ' errDescription is the assertion message, so a failed read shows its reason.
        Assert.True(f.GetOne("Orders", EsMbFunc.CESENUM_MBFUNC_FILTER.kFilterName), f.errDescription)
        Assert.Equal("FN001", f.funcNo)
        Assert.Equal(EsMbConst.Enum_FuncOpType.fill, f.opType)
        ' linkName is not stored on the function. It comes from the linked template RT1's title.
        Assert.Equal("Order form", f.linkName)
    End Sub

    <Fact>
    Public Sub ReadOfMissingFunctionFailsNamingIt()
        Dim f As New EsMbFunc(cs)
        Assert.False(f.GetOne(99))
        ' 20904 is the number for a function that is not there, and the description must include
        ' the id asked for.
        Assert.Equal(20904, f.errNumber)
        Assert.Contains("99", f.errDescription)
    End Sub

    <Fact>
    Public Sub SavingALoadedFunctionUpdatesIt()
        SaveFunc("FN001", "Orders")
        Dim f As New EsMbFunc(cs)
        f.GetOne(1)
        f.funcName = "Purchase orders"
        Assert.True(f.Save(), f.errDescription)
        Assert.Equal(1L, Scalar("select count(*) from ES_MbFunc"))
        ' The row count stays 1 and the version goes from 1 to 2, so saving a loaded function
        ' updates it rather than inserting a copy.
        Assert.Equal(2L, Scalar("select Version from ES_MbFunc where FuncName='Purchase orders'"))
    End Sub

    <Fact>
    Public Sub SavingANewFunctionAgainUpdatesIt()
        Dim f As EsMbFunc = SaveFunc("FN001", "Orders")
        f.funcName = "Purchase orders"
        ' The first Save gave f its funcId (1, as in the first test), so a second Save on the same
        ' object updates that row.
        Assert.True(f.Save(), f.errDescription)
        Assert.Equal(1L, Scalar("select count(*) from ES_MbFunc"))
        Assert.Equal("Purchase orders", Scalar("select FuncName from ES_MbFunc where FuncId=1"))
    End Sub

    <Fact>
    Public Sub RecommandNoFollowsTheLargestNumberPastThreeDigits()
        SaveFunc("FN999", "Orders")
        SaveFunc("FN1000", "Invoices")
        ' The numbers are compared by value. FN1000 is larger than FN999, so the next is FN1001.
        ' Comparing the text would pick FN999 and suggest FN1000, which already exists.
        Assert.Equal("FN1001", New EsMbFunc(cs).RecommandNo())
    End Sub

    <Fact>
    Public Sub CheckUniqueNamesTheFirstClash()
        SaveFunc("FN001", "Orders", "RT1")
        Dim f As New EsMbFunc(cs)
        f.Init(0, "FN001", "Other", 0, "RT2", EsMbConst.Enum_FuncOpType.fill)
        ' With id 0 every stored row counts as a clash. A clashing number gives 1, a clashing name
        ' gives 2, and a clashing template gives 3, which also sets errNumber 20905.
        Assert.Equal(1, f.CheckUnique())
        f.Init(0, "FN002", "Orders", 0, "RT2", EsMbConst.Enum_FuncOpType.fill)
        Assert.Equal(2, f.CheckUnique())
        f.Init(0, "FN002", "Other", 0, "RT1", EsMbConst.Enum_FuncOpType.fill)
        Assert.Equal(3, f.CheckUnique())
        Assert.Equal(20905, f.errNumber)
        ' With id 1 the only matching row is the function itself, so nothing clashes and the
        ' result is 0.
        f.Init(1, "FN001", "Orders", 0, "RT1", EsMbConst.Enum_FuncOpType.fill)
        Assert.Equal(0, f.CheckUnique())
    End Sub

    <Fact>
    Public Sub ListGivesAllFunctionsByName()
        SaveFunc("FN001", "Orders")
        SaveFunc("FN002", "Invoices")
        Dim all As New EsMbFuncs(cs)
        Assert.True(all.GetAll(), all.errDescription)
        ' The list comes back ordered by name, so Invoices comes before Orders although it was
        ' saved second.
        Assert.Equal({"Invoices", "Orders"}, all.list.Select(Function(f) f.funcName))
    End Sub

    <Fact>
    Public Sub ListOfUserGivesOnlyHisFunctions()
        SaveFunc("FN001", "Orders")
        SaveFunc("FN002", "Invoices")
        Dim dba As IDBAccessor = DBPubClass.CreateDBA(cs)
        Dim p As New cESParams
        ' Only function 2 is linked to user 7.
        p.SetInt(0, "FuncId", 2)
        p.SetInt(1, "UserId", 7)
        Assert.True(dba.InsertTable("ES_MbFuncUser", p) AndAlso dba.CommitTrans())
        Dim mine As New EsMbFuncs(cs)
        Assert.True(mine.GetAllOfUser(7, False), mine.errDescription)
        Assert.Equal("Invoices", mine(0).funcName)
        Assert.Equal(1, mine.count)
        ' Passing True for the same user fails with errNumber -1.
        Assert.False(mine.GetAllOfUser(7, True))
        Assert.Equal(-1, mine.errNumber)
    End Sub

    <Fact>
    Public Sub DeleteRemovesFunctionAndTheTemplateNoFunctionOpens()
        SaveTemplate("RT1", "Order form")
        SaveTemplate("RT2", "Invoice form")
        Dim f As EsMbFunc = SaveFunc("FN001", "Orders", "RT1")
        SaveFunc("FN002", "Invoices", "RT2")
        Assert.True(f.Delete(f.funcId), f.errDescription)
        Assert.False(New EsMbFunc(cs).GetOne(f.funcId))
        ' Deleting FN001 also removes RT1, the template only it opened. RT2 and its 2 sheets with
        ' 4 fields in all remain.
        Assert.Equal("RT2", Scalar("select group_concat(RtId) from ES_MbTmp"))
        Assert.Equal(2L, Scalar("select count(*) from ES_MbRTTS"))
        Assert.Equal(4L, Scalar("select count(*) from ES_MbRTFS"))
    End Sub

    <Fact>
    Public Sub DeleteRejectsBadOrMissingId()
        Dim f As New EsMbFunc(cs)
        Assert.False(f.Delete(0))
        ' An id of 0 is refused with -1 before any lookup. Id 5 was never stored and gets 20904,
        ' the same number GetOne gives.
        Assert.Equal(-1, f.errNumber)
        Assert.False(f.Delete(5))
        Assert.Equal(20904, f.errNumber)
    End Sub
End Class
