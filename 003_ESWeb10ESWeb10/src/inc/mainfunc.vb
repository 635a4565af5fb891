Imports System.Linq
Imports System.Web

Namespace inc
    Public Module mainfunc
        ''' <summary>
        ''' Returns the first "xh-id" value, or an empty string when the collection has none.
        ''' </summary>
        Public Function getXHID(coll As System.Collections.Specialized.NameValueCollection) As String
            Dim vals = coll.GetValues("xh-id")
            If vals Is Nothing OrElse vals.Length = 0 Then Return ""
            Return vals(0).ToString()
        End Function

        ''' <summary>
        ''' Overload that takes the session and server utility from the page.
        ''' </summary>
        Public Function joinClnArrvToSession(params As String, ByRef page As System.Web.UI.Page, bookKey As String, Optional paramsIsEncoded As Boolean = False) As ArrayList
            Return joinClnArrvToSession(params, page.Session, bookKey, paramsIsEncoded, page.Server)
        End Function
        ''' <summary>
        ''' The BookData for bookKey is looked up in the session Hashtable "bookDatas". A missing
        ''' key throws with resource S00643, and so does a session with no table, since a new empty
        ''' table is used. Empty params return ArrV unchanged and write nothing. Otherwise the cells
        ''' are edited through joinClnArrV and the table is stored back in the session.
        ''' </summary>
        Public Function joinClnArrvToSession(params As String, ByRef session As System.Web.SessionState.HttpSessionState, bookKey As String, Optional paramsIsEncoded As Boolean = False, Optional httpServerUtility As HttpServerUtility = Nothing) As ArrayList
            Dim bookDatas As Hashtable
            Dim oBookData As BookData

            If session("bookDatas") IsNot Nothing Then
                bookDatas = CType(session("bookDatas"), Hashtable)
            Else
                bookDatas = New Hashtable()
            End If

            If Not bookDatas.ContainsKey(bookKey) Then Throw New Exception(Global.ESWeb10.Resources.res.S00643)
            oBookData = bookDatas(bookKey)
            If params Is Nothing OrElse params.Length = 0 Then Return oBookData.ArrV

            Dim rtn = joinClnArrV(oBookData.ArrV, params, paramsIsEncoded, httpServerUtility)
            bookDatas(bookKey) = oBookData
            session("bookDatas") = bookDatas
            Return rtn
        End Function
        ''' <summary>
        ''' params is a JSON array of cell edits, each with t (table index in arrV), r (row), c
        ''' (column) and v (value). For example, [{"t":0,"r":2,"c":1,"v":"5"}] sets
        ''' arrV(0)(2)(1)("v") to "5". arrV is edited in place and returned. arrFill receives the
        ''' parsed list, and an index out of range throws.
        ''' </summary>
        Public Function joinClnArrV(ByRef arrV As ArrayList, _
                                    params As String, _
                                    Optional paramsIsEncoded As Boolean = False, _
                                    Optional httpServerUtility As HttpServerUtility = Nothing, _
                                    Optional ByRef arrFill As ArrayList = Nothing, _
                                    Optional getTxt As Boolean = False, _
                                    Optional oBaseBook As BaseBook = Nothing) As ArrayList
            If params Is Nothing OrElse params.Length = 0 Then Return arrV
            ' Decoding happens only when the flag is set and a server utility is given; otherwise
            ' params is parsed as it stands.
            If paramsIsEncoded AndAlso httpServerUtility IsNot Nothing Then
                params = httpServerUtility.UrlDecode(params)
            End If

            arrFill = CType(JsonTools.JSONto(params), ArrayList)
            If arrFill.Count = 0 Then Return arrV

            Dim tp As Integer
            Dim r As Integer
            Dim c As Integer
            Dim arrTR As ArrayList

            Dim td As Hashtable
            Dim val As String, txt As String = ""

            Dim arrItem As Hashtable
            Dim enum1 = arrFill.GetEnumerator()
            While enum1.MoveNext()
                arrItem = CType(enum1.Current, Hashtable)
                tp = CInt(arrItem("t"))
                r = CInt(arrItem("r"))
                c = CInt(arrItem("c"))
                val = CStr(arrItem("v"))
                arrTR = CType(arrV(tp), ArrayList)
                td = CType(CType(arrTR(r), ArrayList).Item(c), Hashtable)
                td("v") = val
                ' A txt sent with the edit wins. With getTxt set, txt is instead formatted by
                ' oBaseBook.moFormat.getValByStyle from the cell's fid and the new value.
                ' Otherwise the cell's txt is left unchanged.
                If arrItem.ContainsKey("txt") Then
                    td("txt") = arrItem("txt")
                ElseIf getTxt Then
                    txt = ""
                    oBaseBook.moFormat.getValByStyle(PubWeb.getProp(td, "fid", "").ToString, val, txt)
                    td("txt") = txt
                End If
                ' src is appended to the cell only for a non-empty value, so clearing a cell adds
                ' no src.
                If arrItem.ContainsKey("src") AndAlso val <> "" Then
                    PubWeb.appendProp(td, "src", arrItem("src"))
                End If

            End While
            Return arrV
        End Function

        ''' <summary>
        ''' Each ops element, found at any depth, is mapped by its sn attribute to the list of its
        ''' children's inner texts. Only the first ops element for a given sn is kept, and later
        ''' duplicates are skipped.
        ''' </summary>
        Public Function getOpsHash(rcRoot As System.Xml.XmlElement) As Hashtable
            Dim h As Hashtable = New Hashtable()
            Dim rcOpsList = rcRoot.GetElementsByTagName("ops")

            If rcOpsList Is Nothing Then
                Return h
            End If
            For Each rcOps As System.Xml.XmlElement In rcOpsList
                Dim sn = rcOps.GetAttribute("sn")
                If h.ContainsKey(sn) Then Continue For

                Dim opList As ArrayList = New ArrayList()
                For Each op As System.Xml.XmlElement In rcOps.ChildNodes
                    opList.Add(op.InnerText)
                Next
                h.Add(sn, opList)
            Next
            Return h
        End Function
    End Module
End Namespace
