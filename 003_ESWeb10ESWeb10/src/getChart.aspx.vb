' Redraws one chart of a cached book with a new chart type and returns the image's web path.
' Page_Load picks the book by query key "k" and merges the posted cells into mArrv through
' joinClnArrvToSession. It then maps the posted path into the chart folder and calls updateChart.
' updateChart decrypts the template XML, finds the chart by file name using XPathLiteral, sets the
' type on the chart and its series, and exports the image from mArrv. Errors are collected in
' mbHasError, miErrNum and msErrMsg and form the JSON reply.
Imports System.Xml
Imports System.Text
Imports System.Collections

Imports ESWeb10.ESWeb10.inc
Imports ESCommon

Public Class getChart
    Inherits ESBasePage

    Dim mArrv As ArrayList

    Private mbHasError As Boolean = False
    Private miErrNum As Integer = 0
    Private msErrMsg As String = ""

    Private thisBookData As BookData
    Private thisBookKey As String
    Private mhBookDatas As Hashtable

    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' There is no empty fallback here, so a missing table makes the lookup below throw, which
        ' is reported as -84.
        Me.mhBookDatas = Me.Session("bookDatas")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sChartRet As String = Nothing
        Dim sRet As String = "{isOk:false,errNum:-51,errMsg:'error'}"
        Dim oResult As New Hashtable
        ' Response.End stops the request here, so the code below runs only with a connection.
        If Session("conn") Is Nothing Then

            oResult.Add("isOk", False)
            oResult.Add("errNum", -2)
            oResult.Add("errMsg", mRm.GetString("S00272"))
            sRet = JsonTools.toJson(oResult)
            Response.AppendHeader("xh-id", getXHID(Request.Headers))
            Response.Write(sRet)
            Response.Flush()
            Response.End()
            Response.Close()
        End If

        Try
            Me.thisBookKey = Me.Request.QueryString("k")
            Me.thisBookData = Me.mhBookDatas(Me.thisBookKey)

            Dim exprotPath As String = Me.Request.Form("p")
            Dim chart_type As String = Me.Request.Form("t")
            Dim arrCells As String = Me.Request.Form("data")

            ' The merge happens before validation, so posted cells reach the session even when p
            ' or t is missing.
            Me.mArrv = joinClnArrvToSession(arrCells, Me.Page, Me.thisBookKey)

            If (exprotPath = "" Or chart_type = "") Then
                Me.mbHasError = True
                Me.miErrNum = -69
                Me.msErrMsg = "未指定图表类型或路径。"
                Exit Try
            End If
            ' Only the text after the last "/" is kept and placed in the chart folder.
            ' "../chart/c1.png?1" becomes the folder plus "c1.png?1", and the "?1" suffix is then
            ' stripped to leave "c1.png".
            exprotPath = Server.MapPath("../chart/") & exprotPath.Substring(exprotPath.LastIndexOf("/") + 1)


            If Right(exprotPath, 2) = "?1" Then
                exprotPath = Left(exprotPath, exprotPath.Length - 2)
            End If
            ' A non-numeric t makes Int32.Parse throw, which is reported as -84.
            If Not updateChart(exprotPath, Int32.Parse(chart_type), sChartRet) Then
                Me.mbHasError = True
            Else
                Me.mbHasError = False
            End If
        Catch ex As Exception
            Me.mbHasError = True
            Me.miErrNum = -84
            Me.msErrMsg = ex.Message
        End Try


        oResult.Add("isOk", Not Me.mbHasError)
        If Not Me.mbHasError Then oResult.Add("src", sChartRet)
        If Me.mbHasError Then
            oResult.Add("errNum", Me.miErrNum)
            oResult.Add("errMsg", Me.msErrMsg)
        End If
        sRet = JsonTools.toJson(oResult)
        Response.AppendHeader("xh-id", getXHID(Request.Headers))
        Response.Write(sRet)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub

    ''' <summary>
    ''' 更新图表
    ''' </summary>
    ''' <param name="filePath">图表临时文件</param>
    ''' <param name="s">the chart image's address, once drawn</param>
    ''' <param name="chartType">
    '''                  owcChInChartType.owcChInBarClustered = 51,
    '''         owcChInBarStacked = 52,
    '''         owcChInBarStacked100 = 53,
    '''         owcChInColClustered = 54,
    '''         owcChInColStacked = 55,
    '''         owcChInColStacked100 = 56,
    '''         owcChInLine = 57,
    '''         owcChInAreaStacked = 59,
    '''         owcChInAreaStacked100 = 60,
    '''         owcChInPie = 61,
    '''         owcChInScatterMarkers = 65,
    '''         owcChInScatterMarkersConnected = 66,
    '''         owcChInScatterConnected = 67,
    '''         owcChInColClusteredLine = 501,
    '''         owcChInAreaClustered = 503,
    '''         owcChInDoughnut = 509,
    '''         owcChInBubble = 515,
    '''         owcChInScatterConnectedMarkers = 524,
    '''         owcChInScatterConnectedSmoothed = 526,
    '''         owcChInBarConeClustered = 801,
    '''         owcChInBarConeStacked = 802,
    '''         owcChInBarConeStacked100 = 803,
    '''         owcChInBarCylinderClustered = 807,
    '''         owcChInBarCylinderStacked = 808,
    '''         owcChInBarCylinderStacked100 = 809,
    '''         owcChInBarPyramidClustered = 813,
    '''         owcChInBarPyramidStacked = 814,
    '''         owcChInBarPyramidStacked100 = 815,
    '''         owcChInColConeClustered = 817,
    '''         owcChInColConeStacked = 818,
    '''         owcChInColConeStacked100 = 819,
    '''         owcChInColCylinderClustered = 823,
    '''         owcChInColCylinderStacked = 824,
    '''         owcChInColCylinderStacked100 = 825,
    '''         owcChInColPyramidClustered = 829,
    '''         owcChInColPyramidStacked = 830,
    '''         owcChInColPyramidStacked100 = 831,
    '''         owcChInLine3d = 833,
    '''         owcChInAreaStacked3d = 835,
    '''         owcChInAreaStacked1003d = 836,
    '''         owcChInBarClustered3d = 837,
    '''         owcChInBarStacked3d = 838,
    '''         owcChInBarStacked1003d = 839,
    '''         owcChInColClustered3d = 840,
    '''         owcChInColStacked3d = 841,
    '''         owcChInColStacked1003d = 842,
    '''         owcChInPie3d = 845,
    '''         owcChInLineStacked = 1185,
    '''         owcChInLineStacked100 = 1186
    ''' </param>
    Private Function updateChart(ByVal filePath As String, ByVal chartType As Integer, ByRef s As String) As Boolean

        ' The early False returns record no error number, so Page_Load replies with errNum 0 and
        ' an empty errMsg.
        Dim xmlDoc As New XmlDocument
        ' Clearing the resolver keeps the XML load from fetching external resources.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(Decrypt(Me.thisBookData.TpXml, esSec_op.Tpxml))
        Dim tpRoot As XmlElement = xmlDoc.DocumentElement
        Dim elemCharts As XmlElement = tpRoot.GetElementsByTagName("charts").Item(0)
        If (elemCharts Is Nothing) Then
            Return False
        End If
        If (elemCharts.ChildNodes.Count = 0) Then
            Return False
        End If
        ' The fileName attribute must equal the full mapped physical path passed in. XPathLiteral
        ' keeps quotes in the path from breaking the query.
        Dim eChart As XmlElement = elemCharts.SelectSingleNode("chart[@fileName=" & XPathLiteral(filePath) & "]")
        If eChart Is Nothing Then
            Return False
        End If
        ' The converted type is written to the chart and to every series element, so they all
        ' share one type.
        Dim iType As Integer = EsMsChart.owcType2xlType(chartType)
        eChart.SetAttribute("ChartType", iType)
        For Each item As XmlElement In eChart.GetElementsByTagName("series")
            item.SetAttribute("ChartType", iType)
        Next
        Try
            ' Errors while building the format or exporting the image are reported as -89.
            Dim formatObj As New ESFormat(tpRoot.SelectSingleNode("WebContent").SelectSingleNode("sts"))
            ExprotOneChartImage(eChart, mArrv, formatObj, tpRoot)
            ' The web-relative path is returned, not the physical one.
            s = "../chart/" & IO.Path.GetFileName(filePath)
            updateChart = True
        Catch ex As Exception
            Me.mbHasError = True
            Me.miErrNum = -89
            Me.msErrMsg = ex.Message
            updateChart = False
        End Try

    End Function

    ''' <summary>
    ''' Builds an XPath string literal for any text. Text without ' is wrapped in single quotes,
    ''' text with ' but no " is wrapped in double quotes, and text with both becomes concat(), so
    ''' a'b"c turns into concat('a',"'",'b"c').
    ''' </summary>
    Private Shared Function XPathLiteral(ByVal value As String) As String
        If Not value.Contains("'") Then
            Return "'" & value & "'"
        End If
        If Not value.Contains("""") Then
            Return """" & value & """"
        End If
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function
End Class
