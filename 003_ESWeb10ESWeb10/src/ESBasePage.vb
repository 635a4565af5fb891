' Chooses the page's culture from the browser's first preferred language, or from the
' DefaultCulture setting when that language is not listed in the Cultures setting. Then, on Init,
' it records the culture name and picks up the session's connection. ASP.NET calls
' InitializeCulture before Init, so mName always reflects the culture chosen there. Derived pages
' read mName, thisConn and m_sTitle.
Imports System.Threading
Public MustInherit Class ESBasePage
    Inherits System.Web.UI.Page

    Public mRm As System.Resources.ResourceManager = Resources.res.ResourceManager

    Public mName As String = ""
    Public thisConn As connInfo

    Public m_sTitle As String

    '默认的语言设置在web.config  appsetting
    '<add key="DefaultCulture" value="zh-cn"/>
    '<add key="Cultures" value="zh-cn|en-us|"/>
    '多国语言 初始化
    '     先根据用户所使用的语言信息 UserLanguages 判断是否在应用设置中声明的语言 Cultures - 如果有，拿它，没有则取 DefaultCulture
    Protected Overrides Sub InitializeCulture()
        Try
            '根据用户配置,加载资源
            m_sTitle = Resources.res.S00026
            Dim sCurCulture As String = WebPubFunc.GetSettings("DefaultCulture", "zh-cn")

            ' Only the first Accept-Language entry is checked, lowercased and with "_" turned into
            ' "-": "EN_US" becomes "en-us" and is used only if it is an item of the "|"-separated
            ' Cultures list.
            If Request.UserLanguages.Length > 0 Then '1个语言标记或带权重的多个语言标记，不比较带权重的语言设置 
                Dim sUserLang As String = Request.UserLanguages(0).Replace("_", "-").ToLower
                Dim sCultures As String = WebPubFunc.GetSettings("Cultures", "zh-cn").ToString.ToLower
                If PubWeb.f_itemExists(sUserLang, sCultures, "|") Then
                    sCurCulture = Request.UserLanguages(0).Replace("_", "-")
                End If
            End If
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture(sCurCulture)

            '设置全局应用 Web.config   <add key="DefaultCulture" value="zh-cn"/>  <add key="Cultures" value="zh-cn|en-us|" />

        Catch ex As Exception
            ' Any exception, including an unknown culture name, falls back to DefaultCulture.
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture(WebPubFunc.GetSettings("DefaultCulture", "zh-cn"))
        End Try
        ' The UI culture copies the formatting culture, so resource lookups through mRm use the
        ' same language.
        Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture
    End Sub
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        mName = Thread.CurrentThread.CurrentUICulture.Name.ToLower

        Dim cInfo As New connInfo
        ' thisConn stays Nothing when the session has no "conn" entry.
        If Not Session("conn") Is Nothing Then
            thisConn = Session("conn")
        End If
    End Sub

    ''' <summary>Keeps the open book in the session (EsWebCore.SaveBookToSession).</summary>
    Protected Shared Sub SaveBookToSession(ByVal page As Page, ByVal book As BaseBook)
        EsWebCore.SaveBookToSession(page, book)
    End Sub
End Class
