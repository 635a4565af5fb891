' Creates, reads, lists and deletes a menu function, and saves and reads the menu template it opens.
' The database server is a folder of SQLite files: the first argument, else mb-data beside the program.
Module Program
    Sub Main(ByVal args As String())
        Dim cs As New CESType_ConnState
        cs.server = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mb-data"))
        cs.db = "ESMb"
        Directory.CreateDirectory(cs.server)

        ' A menu template with one sheet of two fields.
        Dim tmp As New EsMbTmp(cs)
        tmp.Init("RT001", "Purchase order")
        Check(tmp.Save(), tmp)
        Dim sheet As EsMbTable = tmp.tables.NewTable(101)
        sheet.title = "Order"
        sheet.r = 1
        sheet.w = 1
        sheet.fields.NewField(1001).title = "Order no."
        sheet.fields.NewField(1002).title = "Supplier"
        Check(tmp.tables.Save(tmp.rtId), tmp.tables)

        ' A menu function that opens the template.
        Dim func As New EsMbFunc(cs)
        func.Init(0, func.RecommandNo(), "Purchase orders", 0, "RT001", EsMbConst.Enum_FuncOpType.fill)
        Console.WriteLine("Unique: {0}", func.CheckUnique() = 0)
        Check(func.Save(), func)
        Console.WriteLine("Created function {0} {1}, id {2}", func.funcNo, func.funcName, func.funcId)

        Dim read As New EsMbFunc(cs)
        Check(read.GetOne("Purchase orders", EsMbFunc.CESENUM_MBFUNC_FILTER.kFilterName), read)
        Console.WriteLine("Read function {0}: {1}, opens {2} ({3})", read.funcId, read.funcName, read.linkId, read.linkName)

        Dim funcs As New EsMbFuncs(cs)
        Check(funcs.GetAll(), funcs)
        Console.WriteLine("Functions: {0}", funcs.count)
        For Each f As EsMbFunc In funcs.list
            Console.WriteLine("  {0} {1}", f.funcNo, f.funcName)
        Next

        Dim back As New EsMbTmp(cs)
        Check(back.GetOne("RT001"), back)
        Console.WriteLine("Template {0}: {1}", back.rtId, back.title)
        For Each t As EsMbTable In back.tables.list
            Console.WriteLine("  sheet {0} {1}, {2} fields", t.rttId, t.title, t.fields.count)
        Next

        ' Deleting the function also removes the template that no function opens any more.
        Check(read.Delete(read.funcId), read)
        Check(funcs.GetAll(), funcs)
        Console.WriteLine("Deleted; functions left: {0}, template found: {1}", funcs.count, New EsMbTmp(cs).GetOne("RT001"))
    End Sub

    Private Sub Check(ByVal ok As Boolean, ByVal o As Bo)
        If ok Then Return
        Console.WriteLine("Failed: {0} ({1})", o.errDescription, o.errNumber)
        Environment.Exit(1)
    End Sub
End Module
