' Stand-in for the engine's ESCore library, its part for links between cases, a case's attachments and pictures and its
' printing: link fields (es_rtfld's link columns), the case that a link field leads to (ESM.GetLinkCaseRcId), a user's
' rights on a template (ESM.GetTmpAcl_withUser, es_tmpacl), a work item or a case by id (ESWorkItem, ESRepCase.GetOne),
' a case's print time (es_case.printTime), a template's charts (es_rtchart), and a case's attachments and pictures (es_caselink, es_casepic: what the
' local tables case_link/case_pic of its workbook hold; their files kept in the store's folder files/<rcId>), on the engine
' stand-in's SQLite store.
Imports ESCommon

Namespace ESCore

    ''' <summary>A user's rights on a template: the es_tmpacl columns c, r, u, d, prt.</summary>
    Public Enum Enum_TmpAcl
        TmpAcl_Create = 1
        TmpAcl_Read = 2
        TmpAcl_Update = 4
        TmpAcl_Delete = 8
        TmpAcl_Print = 16
    End Enum

    Partial Public Class ESxlField
        ''' <summary>0: no link; 1: a case of template linkRtId; 2: the address linkUrl; 3: a case of the template named in the field's cell.</summary>
        Public linkType As Integer
        ''' <summary>"linkedFieldId=thisFieldId[:match:pass],…": the linked case's fields and the fields of this form that give their values.</summary>
        Public LinkPara As String = ""
        Public linkRtId As String = ""
        Public linkUrl As String = ""
        ''' <summary>0: the linked case opens read-only; 1: editable; 2: editable, and a new case (with the passed values) when none matches.</summary>
        Public LinkEditMode As Integer
        ''' <summary>The number of the field's sheet.</summary>
        Public SheetId As Integer

        Friend Sub ReadLink(ByVal f As DataRow, ByVal sheet As Integer)
            linkType = CInt(f("linkType"))
            LinkPara = f("linkPara")
            linkRtId = f("linkRtId")
            linkUrl = f("linkUrl")
            LinkEditMode = CInt(f("linkEditMode"))
            SheetId = sheet
        End Sub
    End Class

    Partial Public Class ESM
        ''' <summary>
        ''' The newest case of template linkRtId whose fields arrLink(0, i) hold the values arrLink(2, i), for each i up to cnt
        ''' with arrLink(3, i) = 1 ("" when none); linkReadOnly when a work item of another user is open on it.
        ''' </summary>
        Public Function GetLinkCaseRcId(ByRef linkRcId As String, ByVal arrLink As Object(,), ByVal cnt As Integer, ByVal linkRtId As String,
                                        ByRef rcId As String, ByRef linkReadOnly As Boolean, ByVal editMode As Integer) As Boolean
            If Not InSession() Then Return False
            If Store.Scalar("select count(*) from es_rt where id=@p0", linkRtId) = 0 Then Return Fail(24630, "No such template: " & linkRtId)
            Dim sql As String = "select c.rcId from es_case c where c.rtId=@p0"
            Dim args As New List(Of Object) From {linkRtId}
            For i As Integer = 0 To cnt
                If CStr(arrLink(3, i)) <> "1" Then Continue For
                sql &= String.Format(" and exists (select 1 from es_casev v where v.rcId=c.rcId and v.fldId=@p{0} and v.v=@p{1})", args.Count, args.Count + 1)
                args.Add(Val(arrLink(0, i)))
                args.Add(CStr(arrLink(2, i)))
            Next
            Dim found As Object = Store.Scalar(sql & " order by c.rcId desc limit 1", args.ToArray())
            rcId = If(found Is Nothing, "", CStr(found))
            linkRcId = rcId
            linkReadOnly = rcId <> "" AndAlso Store.Scalar("select count(*) from es_wi where rcId=@p0 and state=1 and userId<>@p1", rcId, UserId) > 0
            Return True
        End Function

        ''' <summary>Whether userId has the right acl on template rtId, given to him or to one of his roles (es_tmpacl).</summary>
        Public Function GetTmpAcl_withUser(ByVal rtId As String, ByVal userId As String, ByVal acl As Enum_TmpAcl) As Boolean
            If Not InSession() Then Return False
            Dim col As String = Split("c r u d prt")(CInt(Math.Log(acl, 2)))
            Return Store.Scalar("select count(*) from es_tmpacl a where a.rtId=@p0 and a." & col & "<>0 and ((a.authType=1 and a.userId=@p1) or " &
                                "(a.authType=0 and a.roleId in (select roleId from es_userrole where userId=@p1)))", rtId, Val(userId)) > 0
        End Function

        ''' <summary>
        ''' Copies the attachments and pictures of the book kk (local case_link, case_pic) to case rcId, or back (toCase False);
        ''' their files go with them (KeepFile).
        ''' </summary>
        Friend Sub CopyLinksAndPics(ByVal kk As String, ByVal rcId As String, ByVal toCase As Boolean)
            For Each tab As String In {"link", "pic"}
                Dim cols As String = "no, state, name, type, path, rtfId, sh, r, c" & If(tab = "link", ", display, fileName", "")
                Using l As SqliteConnection = Store.OpenLocal(m_localKey), s As SqliteConnection = Store.Open()
                    Dim src As SqliteConnection = If(toCase, l, s), dst As SqliteConnection = If(toCase, s, l)
                    Dim srcTab As String = If(toCase, "case_" & tab & " where kk=@p0", "es_case" & tab & " where rcId=@p0")
                    Store.Command(dst, If(toCase, "delete from es_case" & tab & " where rcId=@p0", "delete from case_" & tab & " where kk=@p0"), {If(toCase, rcId, kk)}).ExecuteNonQuery()
                    Dim n As Integer = Split(cols, ",").Length
                    Using r As SqliteDataReader = Store.Command(src, "select " & cols & " from " & srcTab, {If(toCase, kk, rcId)}).ExecuteReader()
                        While r.Read()
                            Dim args As New List(Of Object) From {If(toCase, rcId, kk)}
                            For i As Integer = 0 To n - 1
                                args.Add(r(i))
                            Next
                            If Not IsDBNull(r("path")) AndAlso CStr(r("path")) <> "" Then KeepFile(r("path"), rcId, toCase)
                            Dim marks = Enumerable.Range(0, n + 1).Select(Function(i) "@p" & i)
                            Store.Command(dst, "insert into " & If(toCase, "es_case" & tab & " (rcId, ", "case_" & tab & " (kk, ") & cols & ") values (" & String.Join(",", marks) & ")", args.ToArray()).ExecuteNonQuery()
                        End While
                    End Using
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Keeps an attachment's or picture's file with case rcId, in the store's files/&lt;rcId&gt; (toCase); or puts it back where
        ''' it was when it is gone from there (the web application empties its chart folder of old files).
        ''' </summary>
        Private Shared Sub KeepFile(ByVal file As String, ByVal rcId As String, ByVal toCase As Boolean)
            Dim kept As String = IO.Path.Combine(Store.Folder(), "files", rcId, IO.Path.GetFileName(file))
            If toCase AndAlso IO.File.Exists(file) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(kept))
                IO.File.Copy(file, kept, True)
            ElseIf Not toCase AndAlso Not IO.File.Exists(file) AndAlso IO.File.Exists(kept) Then
                IO.File.Copy(kept, file)
                IO.File.SetLastWriteTime(file, Now) ' new there, as the chart folder's old files are emptied
            End If
        End Sub
    End Class

    Partial Public Class ESTmp
        ''' <summary>The charts of the template that GetOne read (es_rtchart): id, sheet, name, chartType, r1, c1, r2, c2.</summary>
        Public Function GetCharts() As DataTable
            Return Store.Query("select id, sheet, name, chartType, r1, c1, r2, c2 from es_rtchart where rtId=@p0 order by id", rtId)
        End Function
    End Class

    ''' <summary>A work item by its id.</summary>
    Public Class ESWorkItem
        Inherits EngineObject

        Public rtId As String = ""
        Public RcId As String = ""

        Public Sub connect(ByVal state As CESType_ConnState)
            conn(state)
        End Sub

        Public Function GetOne(ByVal wiId As String, ByVal p2 As Object) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select rtId, rcId from es_wi where id=@p0", Val(wiId))
            If r Is Nothing Then Return Fail(24575, "No such work item: " & wiId)
            rtId = r("rtId")
            RcId = CStr(r("rcId"))
            Return True
        End Function
    End Class

    Partial Public Class ESRepCase
        Public rtId As String = ""

        Public Function GetOne(ByVal rcId As String) As Boolean
            If Not InSession() Then Return False
            Dim r As Object = Store.Scalar("select rtId from es_case where rcId=@p0", Val(rcId))
            If r Is Nothing Then Return Fail(24631, "No such case: " & rcId)
            rtId = r
            ReadFill(rcId)
            Return True
        End Function

        ''' <summary>Records that case rcId was printed now (es_case.printTime, printCount).</summary>
        Public Sub setPrintTime(ByVal rcId As String)
            If Not InSession() Then Throw New Exception(errDescription)
            If Store.Exec("update es_case set printTime=@p0, printCount=printCount+1 where rcId=@p1", Store.Now(), Val(rcId)) = 0 Then Throw New Exception("No such case: " & rcId)
        End Sub
    End Class

End Namespace
