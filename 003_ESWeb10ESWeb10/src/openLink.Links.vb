Imports ESCore

''' <summary>openLink's lookups in the open book's template: a field by id, and the template that a field's cell names.</summary>
Partial Public Class openLink
    Private m_tables As ESxlTables

    ''' <summary>The field fldId of the open book's template and its table; False when the template has no such field.</summary>
    Private Function getFldObj(ByRef oTable As ESxlTable, ByRef oFld As ESxlField, ByVal fldId As Long) As Boolean
        If m_tables Is Nothing Then
            m_tables = New ESxlTables
            m_tables.connect(thisConn.m_state)
            If Not m_tables.GetAll(thisBook.RtId) Then Return False
        End If
        For Each t As ESxlTable In m_tables
            oFld = t.Fields.Item("F" & fldId)
            If oFld IsNot Nothing Then
                oTable = t
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>A link to the template named in the field's cell (linkType 3): takes that template as the link's; False when there is none.</summary>
    Private Function GetRealRt(ByVal oFld As ESxlField) As Boolean
        Dim oTable As ESxlTable = Nothing
        getFldObj(oTable, oFld, oFld.Id)
        Dim tmp As New ESTmpClass_2
        tmp.conn(thisConn.m_state)
        oFld.linkRtId = CStr(GetVal(oFld, oTable.style, CLng(r1), CLng(c1)))
        Return oFld.linkRtId <> "" AndAlso tmp.GetOne(oFld.linkRtId)
    End Function
End Class

Partial Public Class openLink
    ''' <summary>
    ''' Puts the values that a link passes to the new case it opens (Session("TransPara"): the linked template's field id →
    ''' its values, one for each row) into the book kk's local tables, then forgets them.
    ''' </summary>
    Friend Shared Sub PassTransData(ByVal session As SessionState.HttpSessionState, ByVal kk As String, ByVal tables As ESxlTables, ByVal dba As ESCommon.IDBAccessor)
        Dim trans As Hashtable = session("TransPara")
        session.Remove("TransPara")
        If trans Is Nothing Then Exit Sub
        Dim db As New ESCommon.DBPubClass
        For Each t As ESxlTable In tables
            For Each f As ESxlField In t.Fields
                If Not trans.ContainsKey(CStr(f.Id)) Then Continue For
                Dim rn As Integer = 0
                For Each v As Object In CType(trans(CStr(f.Id)), ArrayList)
                    rn += 1
                    Dim cols(2) As ESCommon.CESType_dbCol
                    db.SetDbCol(cols(0), kk, "kk", ESCommon.CESEnum_DataType.ESDT_String, False, "=", False, False)
                    db.SetDbCol(cols(1), rn, "rn", ESCommon.CESEnum_DataType.ESDT_int, False, "=", False, False)
                    db.SetDbCol(cols(2), CStr(v), "v", ESCommon.CESEnum_DataType.ESDT_String, False, "=", False, False)
                    dba.ExecSql("insert into " & t.LocalName & " (kk, rn) select @kk, @rn where not exists (select 1 from " & t.LocalName & " where kk=@kk and rn=@rn)", cols)
                    dba.ExecSql("update " & t.LocalName & " set F" & f.Id & "=@v where kk=@kk and rn=@rn", cols)
                    If t.style = CESEnum_TabStyle.ESTS_1 Then Exit For
                Next
            Next
        Next
    End Sub
End Class
