' Drives a popup pick list for one field of a book: it loads the named standard list, finds the
' field that owns it, maps list columns onto target fields and fetches result pages of 20 rows.
' Callers construct it with a connection and book, optionally give template XML (SetTpXml or
' SetTpRoot) and a start cell (InitForCase or InitFldWithId), then call Init before GetFillInfo or
' GetData, because both rely on m_oF and the cached a_oList. When InitForCase supplied parameter
' values, GetData first passes them through GetSpecOfList and getParasD. Those two build a record
' XML from the template and write it to the local DB before the list query runs.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports ESCore


Public Class EsPopList
    Public m_err As New CesError
    Private thisConn As connInfo
    Private thisBook As BookProp

    ''' <summary>
    ''' Gates InitForCase entirely and decides whether Init loads tables with the local DB key.
    ''' </summary>
    Private m_bHasKK As Boolean
    Private moArrV As ArrayList
    Private m_sName As String

    Private a_oList As ESStdList

    Private m_oF As ESxlField
    Private m_oT As ESxlTable
    Private m_oTabs As ESxlTables
    Private m_iR As Integer
    Private m_iC As Integer

    ''' <summary>
    ''' Holds the decrypted template that getParasD searches. moRcXml serves only as the factory for
    ''' the elements getParasD builds.
    ''' </summary>
    Private moTpXml As New Xml.XmlDocument()
    Private moTpRoot As Xml.XmlElement
    Private moRcXml As New Xml.XmlDocument()

    Private msStdFilter As String = ""
    Private m_sFilter As String = ""
    Private m_sExpSpec As String = ""


    Private m_sGrpFilter As String = ""
    Private msFillFlds As String = ""
    Private msRtfId As Integer

    ''' <summary>
    ''' Comma-separated values matched by position with the field ids in the template's tpara
    ''' attribute.
    ''' </summary>
    Private msParas As String = "" '目前用于传汇总表提交人单据传递提交人ID
    Public Sub New(ByVal conn As connInfo, ByVal hasKK As Boolean, ByVal paraThisBook As BookProp)

        thisConn = conn
        thisBook = paraThisBook
        m_bHasKK = hasKK

    End Sub

    ''' <summary>
    ''' Setting XmlResolver to Nothing before LoadXml stops external references in the decrypted
    ''' text from being fetched.
    ''' </summary>
    Public Sub SetTpXml(ByVal tpXml() As Byte)
        Dim sSec As String = PubWeb.Decrypt(tpXml, PubWeb.esSec_op.Tpxml)
        moTpXml.XmlResolver = Nothing
        moTpXml.LoadXml(sSec)
        moTpRoot = moTpXml.DocumentElement

    End Sub

    Public Sub SetTpRoot(ByVal xml As Xml.XmlElement)
        moTpRoot = xml
    End Sub

    ''' <summary>
    ''' A null or empty filter leaves any earlier msParas in place instead of clearing it.
    ''' </summary>
    Public Sub InitForCase(ByVal arrV As ArrayList, ByVal r As Integer, ByVal c As Integer, ByVal filter As String)
        If Not m_bHasKK Then
            Return
        End If
        moArrV = arrV
        m_iR = r
        m_iC = c
        If filter IsNot Nothing AndAlso filter.Length > 0 Then

            msParas = filter
        End If
    End Sub

    ''' <summary>
    ''' Because this sets m_oTabs, a later Init keeps this field and skips reloading every table.
    ''' </summary>
    Public Sub InitFldWithId(ByVal tabs As ESxlTables, ByVal tId As Integer, ByVal fId As Integer, ByVal pos As Integer, ByVal xlTabs As xlTables)
        m_oTabs = tabs
        m_oT = m_oTabs.Item("T" & tId)
        m_oF = m_oT.Fields.Item("F" & fId)

        Dim xlt As xlTable = xlTabs.item(xlTable.MakeLocalName(tId))
        Dim xlf As xlField = xlt.fields(xlField.MakeLocalName(fId))
        ' The start cell is the field range's top-left corner. pos offsets the row for
        ' tables that grow downward (TABSTYLE_CB) and the column for tsSImpRowCol tables.
        m_iR = xlf.rng.r1
        m_iC = xlf.rng.c1
        ' Example: with r1=3, c1=2 and pos=4, a TABSTYLE_CB table gives row 7 and column 2, and a
        ' tsSImpRowCol table gives row 3 and column 6. Other styles ignore pos.
        If xlt.Style = CESEnum_TabStyle.TABSTYLE_CB Then
            m_iR = m_iR + pos
        ElseIf xlt.Style = CESEnum_TabStyle.tsSImpRowCol Then
            m_iC = m_iC + pos
        End If

    End Sub

    ''' <summary>
    ''' Creates the list once and caches it. On failure the error is copied into m_err and the cache
    ''' is cleared, so the next call tries again.
    ''' </summary>
    Private Function GetListObj() As Boolean
        If a_oList Is Nothing Then
            a_oList = New ESStdList
            a_oList.conn(thisConn.m_state)
            If Not a_oList.GetOne(2, m_sName) Then
                m_err.CheckExecIsOk(a_oList, "")
                a_oList = Nothing
                Return False
            End If
        End If
        Return True
    End Function

    Friend Function Init(ByVal name As String, ByVal rtfId As Integer) As Boolean
        msRtfId = rtfId
        m_sName = name
        If Not GetListObj() Then
            Return False
        End If
        ' Without InitFldWithId, this loads every table of the book and stops at the first table
        ' that has the field "F" & rtfId.
        If m_oTabs Is Nothing Then
            m_oTabs = New ESxlTables
            m_oTabs.connect(thisConn.m_state, thisConn.localDBKey)
            If Not m_bHasKK Then
                m_oTabs.GetAll(thisBook.RtId, "", True)
            Else
                m_oTabs.GetAll(thisBook.RtId, thisConn.localDBKey, True)
            End If

            For Each m_oT In m_oTabs
                m_oF = m_oT.Fields.Item("F" & msRtfId)
                If Not m_oF Is Nothing Then
                    Exit For
                End If
            Next
        End If

        ' Dynamic user fields get their standard-list info filled in from this list's name as a
        ' user list.
        If m_oF.stdType = CESEnum_StdType.stUserDynamic Then
            EsWebCore.SetFldStdInfoOnDynamic(m_oF, m_sName, CESEnum_StdType.stUserList)
        End If

        Return True
    End Function

    ''' <summary>
    ''' 读取选项字段的填充字段配置，
    ''' </summary>
    ''' <param name="mbTables">用于根据表ID判断此ID的表是否存在</param>
    ''' <returns>List<Hashtable(fmIdx, toTId, toFId)></returns>
    ''' <remarks>只处理跨表填充</remarks>
    Friend Function GetFillInfo(ByVal mbTables As Object) As ArrayList
        Dim tId As Integer

        Dim arr As New ArrayList

        'fldsInfo:选项字段->列表字段ID->目标字段ID,(依次循环),
        '目标字段ID为0表示填自己
        Dim s As String = m_oF.ListFill
        ' With no stored mapping, the first list field flagged isReturnText, or else the first
        ' list field, fills this field; for example "12->45". The default is written back into
        ' ListFill so later calls reuse it.
        If String.IsNullOrEmpty(s) Then
            For i As Integer = 1 To a_oList.CountListFld
                If a_oList.ListFld(i).isReturnText Then
                    s = a_oList.ListFld(i).FldId & "->" & m_oF.Id
                    Exit For
                End If
            Next
            If String.IsNullOrEmpty(s) Then
                s = a_oList.ListFld(1).FldId & "->" & m_oF.Id
            End If
            m_oF.ListFill = s
        End If


        Dim dic_fmIdToIdx As New Hashtable
        Dim s_lidx_retText As String = "" 'list中所有显示文本的idx
        Dim tmpSpilt() As String, s1 As String, s2 As String
        ' Maps each list field id, as a string, to its zero-based position. This gives the "fmIdx"
        ' reported for each pair.
        For i As Integer = 1 To a_oList.CountListFld
            With a_oList.ListFld(i)
                dic_fmIdToIdx.Add(.FldId.ToString, i - 1)

                If .BaseType = 6 Then PubWeb.f_appItemToList(i, s_lidx_retText, ",", True)
            End With
        Next


        ' For "12->30,14->0" this yields two tables, such as {fmIdx=position of 12, toFId=30,
        ' toTId=tId}. tId comes only from ExistsFld, so without mbTables it keeps its earlier
        ' value, starting at 0.
        tmpSpilt = s.Split(",")
        For i As Integer = 0 To UBound(tmpSpilt)
            s1 = Split(tmpSpilt(i), "->")(0) : s2 = Split(tmpSpilt(i), "->")(1)

            If Not mbTables Is Nothing AndAlso Not mbTables.ExistsFld(s2, tId) Then
                Continue For
            End If

            ' msFillFlds accumulates the target field ids across calls.
            PubWeb.f_appItemToList(s2, msFillFlds, ",", True)

            Dim dic As New Hashtable
            dic.Add("fmIdx", dic_fmIdToIdx(s1.ToString))
            dic.Add("toFId", CInt(s2))
            dic.Add("toTId", tId)
            arr.Add(dic)
        Next

        Return arr
    End Function


    Private Function GetSpecOfList(ByRef oTabs As ESxlTables, ByRef spec As String) As Boolean
        If Not GetListObj() Then
            Return False
        End If
        Dim [oF] As ESxlField = m_oF
        ' Without a standard filter the list's own expression spec is used. Otherwise the field's
        ' cached filter spec is used, rebuilt through UpdFilterSpec when it is empty.
        If Len([oF].stdFilter) = 0 Then
            spec = a_oList.expSpec
            Return True
        End If

        spec = [oF].stdFilterSpec
        If Len(spec) = 0 Then
            Dim l_o_F As New ESxlField
            l_o_F.connect(thisConn.m_state)
            spec = l_o_F.UpdFilterSpec([oF].Id, [oF].stdFilter, thisBook.RtId, a_oList, False, Nothing, Nothing)
            If l_o_F.errNumber <> 0 Then
                m_err.CheckExecIsOk(l_o_F, "")
                Return False
            End If
        End If

        Dim l_o_RA As ESRuleAgent
        l_o_RA = New ESRuleAgent
        l_o_RA.connect(thisConn.m_state, thisConn.localDBKey)

        l_o_RA.initForApply(thisBook.RtId, thisConn.m_state.userId, thisBook.RcId, thisBook.kk, thisBook.wftName, oTabs.TabsProp, Nothing)

        ' Parameter values only reach the local DB here, just before GetData executes the list.
        If msParas.Length > 0 Then

            getParasD()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes &lt;d&gt;&lt;t i rn rn1 rn2&gt;&lt;r n nu&gt;&lt;f i s bt
    ''' v/&gt;&lt;/r&gt;&lt;/t&gt;&lt;/d&gt; to the local DB, with one t per table of the fields
    ''' named in tpara. Each value is resolved by Rules.getTreeParams from the matching msParas item
    ''' and the current cell. Without a tpara attribute an empty &lt;d&gt; is still written.
    ''' </summary>
    Private Sub getParasD()
        Dim params, dV
        Dim isGrid As Boolean

        Dim rc_info As System.Xml.XmlElement
        rc_info = moRcXml.CreateElement("d")
        Dim rcXf, node, t_node, p_node As System.Xml.XmlElement
        Dim i As Integer
        Dim n As Long
        Dim tId As String
        Dim fId As String

        node = CType(moTpRoot.SelectSingleNode("ts/t/f[@i='" & msRtfId & "']"), Xml.XmlElement)

        If Not node.Attributes.GetNamedItem("tpara") Is Nothing Then

            Dim f1 As Xml.XmlElement

            Dim tpara As String = node.GetAttribute("tpara")


            If tpara.Trim <> "" Then
                params = Split(tpara, ",")
                dV = Split(msParas, ",")
                For i = 0 To UBound(params)
                    fId = params(i)
                    f1 = CType(moTpRoot.SelectSingleNode("ts/t/f[@i='" & fId & "']"), Xml.XmlElement)
                    p_node = CType(f1.ParentNode, Xml.XmlElement)

                    ' Grid tables also get x and y set to 1 on their first row.
                    isGrid = (p_node.GetAttribute("s") = CESEnum_TabStyle.tsGrid)

                    tId = p_node.GetAttribute("i")

                    t_node = rc_info.SelectSingleNode("t[@i='" & tId & "']")
                    If t_node Is Nothing Then

                        t_node = moRcXml.CreateElement("t")
                        rc_info.AppendChild(t_node)

                        t_node.SetAttribute("i", tId)
                        t_node.SetAttribute("rn", CStr(1))
                        t_node.SetAttribute("rn1", CStr(1)) '行政柱
                        t_node.SetAttribute("rn2", CStr(1)) '列序柱

                        rcXf = moRcXml.CreateElement("r")
                        t_node.AppendChild(rcXf)
                        rcXf.SetAttribute("n", CStr(1))
                        rcXf.SetAttribute("nu", CStr(0))
                        If isGrid Then
                            rcXf.SetAttribute("x", CStr(1))
                            rcXf.SetAttribute("y", CStr(1))
                        End If
                    Else
                        ' A table already created by an earlier parameter reuses its first row.
                        rcXf = CType(t_node.ChildNodes(0), Xml.XmlElement)
                    End If

                    Dim v0 As String
                    If IsArray(dV) Then
                        v0 = Rules.getTreeParams(CStr(dV(i)), moArrV, m_iR, m_iC)
                    Else
                        v0 = ""
                    End If

                    ' A value such as "a:b:c" is spread over rows 1 to 3, adding r elements as
                    ' needed and raising rn to 3. A value beginning with ":" has IndexOf 0, so it
                    ' is stored unsplit.
                    If v0.IndexOf(":") > 0 Then
                        Dim vs()
                        vs = v0.Split(":")


                        For n = 0 To vs.Length - 1
                            If n > 0 Then
                                If n + 1 > t_node.ChildNodes.Count Then
                                    rcXf = moRcXml.CreateElement("r")
                                    t_node.AppendChild(rcXf)
                                    rcXf.SetAttribute("n", CStr(n + 1))
                                Else
                                    rcXf = CType(t_node.ChildNodes(n), Xml.XmlElement)
                                End If

                            End If

                            node = moRcXml.CreateElement("f")
                            rcXf.AppendChild(node)
                            With node
                                .SetAttribute("i", f1.GetAttribute("i"))
                                ' A template size of -1 is stored as 0.
                                .SetAttribute("s", IIf(f1.GetAttribute("s") = -1, 0, f1.GetAttribute("s")))
                                .SetAttribute("bt", f1.GetAttribute("bt"))
                                .SetAttribute("v", vs(n))
                            End With

                        Next

                        t_node.SetAttribute("rn", CStr(Math.Max(CInt(t_node.GetAttribute("rn")), vs.Length)))
                    Else

                        node = moRcXml.CreateElement("f")
                        rcXf.AppendChild(node)
                        With node
                            .SetAttribute("i", f1.GetAttribute("i"))
                            .SetAttribute("s", IIf(f1.GetAttribute("s") = -1, 0, f1.GetAttribute("s")))
                            .SetAttribute("bt", f1.GetAttribute("bt"))
                            .SetAttribute("v", v0)
                        End With
                    End If
                Next

            End If
        End If


        localDB.RcXml2LocalDB(rc_info, thisBook.RtId, thisBook.kk, thisConn.localDba, thisConn.localDBKey, False)
    End Sub

    Friend Function GetData(ByRef recordNum As Integer, ByRef pageIndexBaseOne As Integer, ByRef arrRs As Object, ByRef pageNum As Integer _
        , Optional ByVal filter As String = "", Optional ByVal bFirst As Boolean = False) As Boolean

        ' Outputs are reset first, so a skipped query returns zero records and zero pages.
        recordNum = 0 : pageNum = 0 : Dim pageSize As Integer = 20
        Dim totalNum As Integer = 0


        If Not GetListObj() Then
            Return False
        End If

        ' The query is skipped only on the first call for a list marked showByFilter, so such
        ' lists stay empty until a later call.
        If Not bFirst Or bFirst And Not a_oList.showByFilter Then
            Dim rds As ESCommon.IRecordset
            Dim dataFilter As String = getDataFilter()

            If Not GetSpecOfList(m_oTabs, m_sExpSpec) Then
                Return False
            End If
            rds = a_oList.Execute(m_sExpSpec, pageSize, pageIndexBaseOne, m_sGrpFilter, dataFilter _
                                    , thisBook.RtId, thisBook.kk, thisConn.localDBKey, "", 0, _
                                    totalNum, GetFilter(filter))
            Using rds2 As New EsComWrapper(rds)
                If Not a_oList.errNumber = 0 Then

                    m_err.CheckExecIsOk(a_oList, "")
                    Return False
                End If
                ' When Execute leaves totalNum at 0, the recordset's own TotalCount is used
                ' instead.
                If totalNum = 0 Then
                    totalNum = rds.TotalCount
                End If
                recordNum = totalNum

                If Not rds.EOF Then
                    arrRs = rds.GetRows(0, 0)
                    ' Example: 45 records give Ceiling(45/20) = 3 pages. Max keeps the count at 1
                    ' or more whenever rows came back.
                    pageNum = Math.Max(1, Math.Ceiling(totalNum / pageSize))
                End If
            End Using

        End If

        ' The requested page is clamped to the last page. With no rows pageNum is 0, so the index
        ' becomes 0.
        If pageIndexBaseOne > pageNum Then pageIndexBaseOne = pageNum

        Return True

    End Function

    ''' <summary>
    ''' Wraps a search term for a LIKE-style match unless it already starts or ends with "%": "abc"
    ''' becomes "%abc%", while "ab%" and "" are unchanged.
    ''' </summary>
    Private Function GetFilter(ByVal filter As String) As String
        Dim s As String = filter
        If Not String.IsNullOrEmpty(s) AndAlso Not Left(s, 1) = "%" AndAlso Not Right(s, 1) = "%" Then
            s = "%" & s & "%"
        End If
        Return s
    End Function

    Private Function getDataFilter() As String

        ' When both filters are set, the result is m_sFilter's root element with the last child of
        ' msStdFilter's root appended to it. Both documents are loaded through the same
        ' XmlDocument, so the node can be moved without importing.
        If msStdFilter = "" Then
            getDataFilter = m_sFilter
        ElseIf m_sFilter = "" Then
            getDataFilter = msStdFilter
        Else

            Dim c_r01 As Xml.XmlElement
            Dim c_p2 As Xml.XmlElement
            Dim c_n2 As Xml.XmlNode
            Dim doc As Xml.XmlDocument

            doc = New Xml.XmlDocument()
            doc.XmlResolver = Nothing

            doc.LoadXml(m_sFilter)
            c_r01 = doc.DocumentElement

            doc.LoadXml(msStdFilter)

            c_p2 = doc.DocumentElement
            c_n2 = c_p2.LastChild
            c_r01.AppendChild(c_n2)
            getDataFilter = c_r01.OuterXml

            doc = Nothing
            c_r01 = Nothing
            c_p2 = Nothing
            c_n2 = Nothing
        End If
    End Function


End Class
