Imports System
Imports System.IO
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports ESCommon
Imports ESCore

Public Class ExcelView
    Public Shared Function stdType2TdStyle(ByVal stdType As Integer) As ESCore.editStyle
        Return stdType2TdStyle(stdType, Nothing)
    End Function
    Public Shared Function stdType2TdStyle(ByVal stdType As Integer, ByVal f As ESCore.ESxlField) As ESCore.editStyle
        Dim tmp As ESCore.editStyle = editStyle.textbox

        tmp = CType(stdType, editStyle)

        Select Case stdType
            ' The engine's standard lists and trees (es_std.stdType 1, 2), as a dynamic field's rule names them.
            Case CESEnum_StdType.CES_List
                tmp = editStyle.dropdown
            Case CESEnum_StdType.CES_Tree
                tmp = editStyle.tree
            Case 3
                tmp = editStyle.dropdown
            Case 4
                tmp = editStyle.tree
            Case 5
                tmp = editStyle.list
            Case 6
                tmp = editStyle.dynamic
            Case Else
                If stdType > 0 Then
                    tmp = editStyle.textbox
                End If
        End Select

        Return tmp
    End Function

    Shared Function GetCellHeightHasRowspan(ByVal r1 As Integer, ByVal r2 As Integer, ByVal rowsHidden As Hashtable, ByVal rowsNotstd As Hashtable, ByVal stdHeight As Double)
        Dim height As Integer = 0
        Dim r As Integer

        For r = r1 To r2
            height = CInt(height + GetRowHeight(r, rowsHidden, rowsNotstd, stdHeight))
        Next

        Return height
    End Function

    Public Shared Function MakeImg(ByRef oCell As Hashtable, ByVal sheetNo As Integer, ByVal r As Long, ByVal c As Long, ByVal arrT As ArrayList, ByVal mRm As System.Resources.ResourceManager, ByVal rowsHidden As Hashtable, ByVal rowsNotstd As Hashtable, ByVal stdHeight As Double) As String
        Dim src As String
        Dim imgLink As String
        Dim cellStyle As String = ""

        Dim imgTag As String
        Dim imgWidth As String = ""
        Dim imgHeight As String

        Dim i_begin As Integer
        Dim i_end As Integer
        Dim i As Integer
        Dim w As Double

        If PubWeb.getProp(oCell, "v", "") = "" Then Return ""
        If Not oCell.ContainsKey("src") Then Return ""
        src = CStr(oCell("src"))
        imgLink = ""

        Dim js As String = ""
        If CInt(oCell("s")) > -1 Then
            js = "<img class='contextmenu1' title='" + mRm.GetString("S00273") + "' onclick='javascript:if (window.clickImage) clickImage(event);' onmouseenter='javascript:if (window.createMenu) createMenu(event, 1);' src='../chart/" + HttpUtility.HtmlAttributeEncode(src) + "'"
        Else
            js = "<img class='contextmenu1' title='" + mRm.GetString("S00273") + "' onclick='javascript:if (window.clickImage) clickImage(event);' src='../chart/" + HttpUtility.HtmlAttributeEncode(src) + "'"
        End If

        cellStyle = "style='cursor:pointer;border:0;"

        If Not oCell.ContainsKey("colSpan") Then
            If Not arrT(0)(c).containskey("width") Then
                imgWidth = "100%"
            Else
                imgWidth = arrT(0)(c)("width")
            End If
        Else
            i_begin = CInt(c)
            i_end = CInt(c + oCell("colSpan") - 1)
            w = 0
            For i = i_begin To i_end
                If Not arrT(0)(i).containskey("width") Then
                Else
                    imgWidth = arrT(0)(i)("width")
                    w = w + CDbl(imgWidth.Substring(0, imgWidth.Length - 2))
                End If
            Next

            If w > 0 Then
                imgWidth = (w - 10).ToString() + "pt"
            Else
                imgWidth = "100%"
            End If
        End If
        If imgWidth.Length > 0 Then
            cellStyle = cellStyle + "width:" + imgWidth + ";"
        End If

        imgHeight = ""
        Dim int_r2 As Integer = CInt(r)
        If oCell.ContainsKey("rowSpan") Then
            int_r2 = CInt(r + oCell("rowSpan") - 1)
        End If
        Dim h As Double = CDbl(ExcelView.GetCellHeightHasRowspan(CInt(r), int_r2, rowsHidden, rowsNotstd, stdHeight))
        If h > 8 Then
            imgHeight = (h - 8).ToString() + "px"
        Else
            imgHeight = "100%"
        End If
        cellStyle = cellStyle + "height:" + imgHeight + ";"

        imgTag = js + cellStyle + "'></img>"

        Return imgTag
    End Function

    Public Shared Function GetRowHeight(ByVal r As Integer, ByVal rowsHidden As Hashtable, ByVal rowsNotstd As Hashtable, ByVal stdHeight As Double) As Double
        If rowsHidden.ContainsKey(r) Then
            Return 0
        End If

        If rowsNotstd.ContainsKey(r) Then
            Return CDbl(rowsNotstd(r))
        End If

        Return stdHeight
    End Function

    Public Shared Function MakeHref(ByRef oCell As Hashtable, ByVal page As Page) As String
        If PubWeb.getProp(oCell, "v", "") = "" Then Return ""
        If Not oCell.ContainsKey("src") Then Return ""
        Dim hrefTag As String
        hrefTag = "<a href='"
        Dim src As String = CStr(oCell("src"))
        If ConfigurationManager.AppSettings("LinkURLEncode") Is Nothing OrElse ConfigurationManager.AppSettings("LinkURLEncode") = "1" Then
            hrefTag = hrefTag + "../chart/" + HttpUtility.HtmlAttributeEncode(page.Server.UrlPathEncode(src.Substring(Len("../chart/"))))
        Else
            hrefTag = hrefTag + HttpUtility.HtmlAttributeEncode(src)
        End If
        hrefTag = hrefTag + "'"
        hrefTag = hrefTag & " id='" & HttpUtility.HtmlAttributeEncode(CStr(oCell("v"))) & "'"
        hrefTag = hrefTag + " Target='_blank'"
        Dim cs As String
        cs = GetHrefCssName_(oCell)
        cs = cs + " " + "contextmenu0"
        hrefTag = hrefTag + " class='" + cs.Trim() + "'"

        hrefTag = hrefTag + " onclick='javascript:if (window.clickImage) clickImage(event);'"

        If CInt(oCell("s")) > -1 Then
            hrefTag = hrefTag + " onmouseenter='javascript:if (window.createMenu) createMenu(event, 0);'"
        End If

        hrefTag = hrefTag + " >"
        hrefTag = hrefTag & HttpUtility.HtmlEncode(CStr(oCell("txt"))) & "</a>"
        Return hrefTag
    End Function

    Public Shared Function MakeHrefForUrl(ByRef oCell As Hashtable, ByVal page As Page) As String
        If PubWeb.getProp(oCell, "v", "") = "" Then Return ""

        Dim hrefTag As String
        hrefTag = "<a href='"
        Dim url As String = PubWeb.getProp(oCell, "v", "")
        If Not Regex.IsMatch(url.ToLower(), "^(http:|https:|ftp:|mailto:)") Then
            url = IIf(url.IndexOf("@") > 0, "mailto:", "http://") & url
        End If

        hrefTag = hrefTag + HttpUtility.HtmlAttributeEncode(url)
        hrefTag = hrefTag + "'"
        hrefTag = hrefTag + " Target='_blank'"
        Dim cs As String
        cs = GetHrefCssName_(oCell)
        cs = cs + " " + "contextmenu0"
        hrefTag = hrefTag + " class='" + cs.Trim() + "'"

        hrefTag = hrefTag + " onclick='javascript:if (window.clickImage) clickImage(event);'"

        If CInt(oCell("s")) > -1 Then
            hrefTag = hrefTag + " onmouseenter='javascript:if (window.createMenu) createMenu(event, 0);'"
        End If

        hrefTag = hrefTag + " >"
        hrefTag = hrefTag & HttpUtility.HtmlEncode(CStr(oCell("txt"))) & "</a>"
        Return hrefTag
    End Function

    Public Shared Function MakeTxt(ByRef oCell As Hashtable, ByVal r As Integer, ByVal c As Integer, ByVal kk As String, ByVal isNotStdRow As Boolean, ByVal rowsHidden As Hashtable, ByVal rowsNotstd As Hashtable, ByVal stdHeight As Integer) As String
        Dim isStdRow As Boolean = Not isNotStdRow
        Dim txt As String = ""
        If oCell.ContainsKey("txt") Then txt = CStr(oCell("txt"))
        txt = HttpUtility.HtmlEncode(txt).Replace(ControlChars.CrLf, "<br>").Replace(ControlChars.Lf, "<br>").Replace(" ", "&nbsp;")

        If oCell.ContainsKey("link") Then
            txt = "<a href='" + "#" + "' " + GetHrefHtmlCss_(oCell) + " onclick=" + """" + "javascript:GotoLink(" & oCell("link") & "," & r & "," & c & ",'" & kk & "')" & ";" & """>" & txt & "</a>"

        ElseIf isStdRow Then
            Dim divHtm As String
            Dim cssClass As String
            Dim divTag As String
            divHtm = ""
            cssClass = ""
            If oCell.ContainsKey("css") Then
                cssClass = oCell("css") & "-div"
            End If

            If oCell.ContainsKey("rowSpan") Then
                Dim r2 As Integer = CInt(ExcelView.GetCellHeightHasRowspan(r, r + oCell("rowSpan") - 1, rowsHidden, rowsNotstd, stdHeight))
                divTag = " style=" + """" + "max-height:" + CStr(r2) + "px;_height: expression(this.scrollHeight > " + CStr(r2) + " ? '" + CStr(r2) + "px': 'auto');" + """"
                If cssClass.Length > 0 Then
                    divTag = divTag + "class='" + cssClass + "'"
                End If
            Else
                divTag = " class='" + PubWeb.GetCssClsHeightName(CStr(rowsNotstd(r)), False) + "-div "
                If cssClass.Length > 0 Then
                    divTag = divTag + cssClass
                End If
                divTag = divTag + "'"
            End If
            txt = "<div " + divTag + ">" + txt + "</div>"
        End If
        Return txt
    End Function

    Public Shared Function GetPicFileToLocal(ByVal sPicNo As String, ByVal thisConn As connInfo, Optional ByRef path As String = "") As String
        Dim esm As ESCore.ESM
        Dim fileName As String

        fileName = ""

        esm = New ESCore.ESM
        esm.connect(thisConn.m_state, thisConn.localDBKey, 1)
        path = esm.picToLocal(sPicNo, 1)
        If esm.errNumber <> 0 Then
            Throw New System.Exception("查看图片出错(" & esm.errNumber & "): " & esm.errDescription)
        End If

        fileName = Mid(path, InStrRev(path, "\") + 1)
        fileName = "../chart/" + fileName
        Return fileName
    End Function

    Public Shared Function GetPicAfterSelected(ByVal kk As String, ByVal thisConn As connInfo, ByVal page As Page, ByRef arrFill As ArrayList)

        Dim bt As Integer
        Dim Sh As Long
        Dim r As Long
        Dim c As Long
        Dim pubDB As ESCommon.DBPub
        Dim number As Object
        Dim hash As Hashtable
        Dim obj As ESCommon.IDBAccessor
        Dim picFileName, rtfId As String
        Dim t As Integer
        Dim text As String
        Dim fileName As String

        Dim ie As IEnumerator = arrFill.GetEnumerator()
        pubDB = New ESCommon.DBPub()

        obj = thisConn.localDba

        While ie.MoveNext()
            hash = CType(ie.Current, Hashtable)

            bt = CInt(hash("bt"))

            text = CStr(hash("v"))
            If bt = 6 Then
                If text = "" Then Continue While

                t = CInt(hash("t"))

                r = CLng(hash("r"))
                c = CLng(hash("c"))

                picFileName = CStr(hash("src"))
                rtfId = CStr(hash("fld"))

                If picFileName = "" Then
                    picFileName = GetPicFileToLocal(CStr(hash("picNo")), thisConn, fileName)
                    hash("src") = picFileName
                Else
                    fileName = page.Server.MapPath("../chart") + "\" + Path.GetFileName(picFileName)
                End If

                If picFileName = "" Then Continue While


                Dim dbCols(10) As CESType_dbCol
                'kk
                pubDB.SetDbCol(dbCols(1), kk, "kk", 1, False, "=", False, False)
                'no
                pubDB.SetDbCol(dbCols(2), text, "no", 1, False, "=", False, False)
                'state=1
                pubDB.SetDbCol(dbCols(3), 1, "state", 2, False, "=", False, False)
                'name
                pubDB.SetDbCol(dbCols(4), text, "name", 1, False, "=", False, False)
                'type
                pubDB.SetDbCol(dbCols(5), Path.GetExtension(fileName), "type", 1, False, "=", False, False)
                'path
                pubDB.SetDbCol(dbCols(6), fileName, "path", 1, False, "=", False, False)
                'rtfId
                pubDB.SetDbCol(dbCols(7), rtfId, "rtfId", 1, False, "=", False, False)
                'sh
                pubDB.SetDbCol(dbCols(8), t, "sh", 2, False, "=", False, False)
                'r
                pubDB.SetDbCol(dbCols(9), r, "r", 2, False, "=", False, False)
                'c
                pubDB.SetDbCol(dbCols(10), c, "c", 2, False, "=", False, False)

                obj.InsertTable("case_pic", dbCols, "", "", 1)
            End If
        End While
        Return number
    End Function


    Private Shared Function GetHrefHtmlCss_(ByRef oCell As Hashtable) As String
        Dim hrefCss As String = ""
        Dim cs As String
        cs = GetHrefCssName_(oCell)
        If cs.Length > 0 Then
            hrefCss = "class='" + cs + "'"
        End If
        Return hrefCss
    End Function
    Private Shared Function GetHrefCssName_(ByRef oCell As Hashtable) As String
        Dim cs As String = ""
        If oCell.ContainsKey("css") Then
            cs = oCell("css") & "-div"
        End If
        Return cs
    End Function
End Class

Public Class IMC
    Shared m_oIMA As ESCommon.IMA = New ESCommon.IMAClass

    Friend Shared Sub SendMsgOfSchChange(ByVal conn As connInfo)
        SendMsg(conn, CESEnum_IMesop.IMOP_schChange)
    End Sub

    Private Shared Sub SendMsg(ByVal conn As connInfo, ByVal esop As CESEnum_IMesop)
        Dim msg As ESCommon.MsgInfo = New ESCommon.MsgInfo()
        With msg
            .tag = "message"
            .msgType = CESEnum_IMmsgType.MT_notice
            .fromJid = conJid(conn.m_state.uid, conn.m_state.server, conn.m_state.db, conn.m_state.sesId)
            .fromDisp = conn.m_state.userName

            .esop = esop

            .esRcId = ""
            .esWiId = ""

            .subject = ""
            .body = ""
            .backWi = ""
            .stopSesIds = ""
        End With
        m_oIMA.SendMsg(conn.m_state.server, conn.m_state.port, msg)
    End Sub

    Private Shared Function conJid(ByVal uid As String, ByVal server As String, Optional ByVal db As String = "", Optional ByVal sesId As String = "", Optional ByVal ip As String = "", Optional ByVal localPort As Long = 0) As String
        Dim con As String = ""

        If uid <> "" Then
            con = uid + "@"
        End If
        If db <> "" Then
            con += server + "|" + db
        End If
        If sesId <> "" Then
            con = con + "/" + sesId
            If ip <> "" Then
                con += ":" + ip + ":" + CStr(localPort)
            End If
        End If
        Return con
    End Function
End Class

Public Class ESImgCode
    Private Const miFontSize As Integer = 12
    Private Const miConstWidthDegree As Integer = 12
    Private Const miConstHeight As Integer = 20
    Private Shared miCharNum As Integer = 4    '验证码长度（默认4）
    Private Shared miCharMode As Integer = 1   '验证码字符模式：1数字；2字母；其他all
    Private Shared miVerityMode As Integer = 0  '验证字符大小写模式：0不区分；1区分
    Private Shared msFont As String = "Arial"   '字体（默认Arial）
    Private Shared miWidth As Integer = 0   '图像宽度（默认根据验证码长度决定）
    Private Shared miHeight As Integer = miConstHeight   '图像高度（默认miConstHeight）

    Private Shared msCode As String    '验证码字符
    Private Shared mImg As System.Drawing.Image    '图像
    Private Shared miErrNumber As Integer   '错误号
    Private Shared msErrDescription As String  '错误描述

    '验证码长度（默认4）
    Public Shared WriteOnly Property CharNum() As Integer
        Set(ByVal Value As Integer)
            miCharNum = Value
        End Set
    End Property
    '验证码字符模式：1数字；2字母；其他all
    Public Shared WriteOnly Property CharMode() As Integer
        Set(ByVal Value As Integer)
            miCharMode = Value
        End Set
    End Property
    '验证字符大小写模式：0不区分；1区分
    Public Shared WriteOnly Property VerityMode() As Integer
        Set(ByVal Value As Integer)
            miVerityMode = Value
        End Set
    End Property
    '字体（默认Arial）
    Public Shared WriteOnly Property Font() As String
        Set(ByVal Value As String)
            msFont = Value
        End Set
    End Property
    '图像宽度（默认根据验证码长度决定）
    Public Shared WriteOnly Property ImgWidth() As Integer
        Set(ByVal Value As Integer)
            miWidth = Value
        End Set
    End Property
    '图像高度（默认miConstHeight）
    Public Shared WriteOnly Property ImgHeight() As Integer
        Set(ByVal Value As Integer)
            miHeight = Value
        End Set
    End Property
    '验证码字符
    Public Shared ReadOnly Property Code() As String
        Get
            Dim tmp As String
            tmp = msCode
            Return tmp
        End Get
    End Property
    '图像
    Public Shared ReadOnly Property Img() As System.Drawing.Image
        Get
            Dim tmp As System.Drawing.Image
            tmp = mImg
            Return tmp
        End Get
    End Property
    '错误号
    Public Shared ReadOnly Property ErrNumber() As Integer
        Get
            Dim tmp As Integer
            tmp = miErrNumber
            Return tmp
        End Get
    End Property
    '错误描述
    Public Shared ReadOnly Property ErrDescription() As String
        Get
            Dim tmp As String
            tmp = msErrDescription
            Return tmp
        End Get
    End Property

    '生成验证码图像
    Public Shared Function CreateImg() As Boolean
        Dim bmpImg As Bitmap
        Dim gpc As Graphics
        If miCharNum < 2 Or miCharNum > 8 Then miCharNum = 4
        '生成随机字符串
        msCode = GetRandomCode()
        If miWidth <= 0 Then miWidth = CInt(Math.Ceiling(miCharNum * miConstWidthDegree))
        If miHeight <= 0 Then miHeight = miConstHeight
        bmpImg = New Bitmap(miWidth, miHeight)
        gpc = Graphics.FromImage(bmpImg)
        Try
            '设置背景颜色
            gpc.Clear(Color.White)    '背景颜色
            '设置字体
            Dim fontsize As System.Drawing.Font = New System.Drawing.Font(msFont, miFontSize)
            Dim lgb As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush( _
                New Rectangle(0, 0, bmpImg.Width, bmpImg.Width), _
                Color.Blue, Color.Purple, 1.2F, True)
            '写字符串至Graphics对象
            gpc.DrawString(msCode, fontsize, lgb, 2, 2)
            '设置边框
            gpc.DrawRectangle(New Pen(Color.SaddleBrown), 0, 0, bmpImg.Width - 1, bmpImg.Height - 1)
            '生成位图
            Dim oMs As System.IO.MemoryStream = New System.IO.MemoryStream()
            bmpImg.Save(oMs, System.Drawing.Imaging.ImageFormat.Gif)
            Dim objImg As System.Drawing.Image = System.Drawing.Image.FromStream(oMs)
            oMs = Nothing
            gpc.DrawImage(objImg, 2, 2, miWidth, miHeight)   '生成的图片对象
            mImg = objImg
        Catch ex As Exception
            miErrNumber = -2
            msErrDescription = ex.Message
            gpc.Dispose()
            bmpImg.Dispose()
            Return False
        End Try
        gpc.Dispose()
        bmpImg.Dispose()
        Return True
    End Function

    '生成随机验证码
    Private Shared Function GetRandomCode() As String
        Dim rng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
        Dim buf(3) As Byte
        Dim code As String = ""
        Dim charstr As String = ""
        Dim i As Integer = 0
        If miCharMode.Equals(1) Then
            charstr = "0123456789"
        ElseIf miCharMode.Equals(2) Then
            charstr = "abcdefghijkmnpqrstuvwyzABCDEFGHJKLMNPQRSTUVWYZ"
        Else
            charstr = "0123456789" & "abcdefghijkmnpqrstuvwyzABCDEFGHJKLMNPQRSTUVWYZ"
        End If
        For i = 1 To miCharNum
            rng.GetBytes(buf)
            code = code & charstr.Substring(CInt(BitConverter.ToUInt32(buf, 0) Mod CUInt(charstr.Length)), 1)
        Next i
        Return code
    End Function

    '获取验证结果
    Public Shared Function GetVerity(ByVal vfcode As String, ByVal imgcode As String) As Boolean
        If miVerityMode.Equals(0) Then
            imgcode = imgcode.ToUpper()
            vfcode = vfcode.ToUpper()
        End If
        If vfcode.Equals(imgcode) Then
            Return True
        End If
        Return False
    End Function
End Class
