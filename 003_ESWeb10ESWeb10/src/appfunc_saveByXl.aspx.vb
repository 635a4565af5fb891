Partial Public Class Appfunc_saveByXl
    Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtConnId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtUserId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidK As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidBookXml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidFsXml0 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidFsXml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents l1 As System.Web.UI.WebControls.Label
    Protected WithEvents l2 As System.Web.UI.WebControls.Label
    Protected WithEvents btnNewFile As System.Web.UI.WebControls.LinkButton
    Protected WithEvents l3 As System.Web.UI.WebControls.Label
    Protected WithEvents l4 As System.Web.UI.WebControls.Label
    Protected WithEvents l5 As System.Web.UI.WebControls.Label
    Protected WithEvents hidUrl1 As System.Web.UI.HtmlControls.HtmlInputHidden
    Private thisBookData As BookData
    ''' <summary>
    ''' Holds the same Hashtable object stored in Session("bookDatas"), since CType only casts the
    ''' reference; it stays Nothing when the session has no such entry.
    ''' </summary>
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' Runs before Load on every request, so the book table and the label texts are ready before
    ''' any postback handling.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        If Not Session("bookDatas") Is Nothing Then
            mhBookDatas = CType(Session("bookDatas"), Hashtable)
        End If
        ' Labels are set during Init on every request, postbacks included, so they never render
        ' blank.
        Me.l1.Text = mRm.GetString("S00190")
        Me.l2.Text = mRm.GetString("S00191")
        Me.l3.Text = mRm.GetString("S00192")
        Me.l4.Text = mRm.GetString("S00193")
        Me.l5.Text = mRm.GetString("S00194")
        btnNewFile.Text = mRm.GetString("S02006")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not IsPostBack Then
            ' Without a connection in session, the page shows resource message S00272 through
            ' errDebug and leaves Page_Load early.
            If Session("conn") Is Nothing Then
                errDebug(Me, 3859, mRm.GetString("S00272"), True)
                ' Binds before the early exit so that data-binding expressions are still evaluated
                ' on the error path.
                Me.Page.DataBind()
                Exit Sub
            Else
                ' The user and session ids are written only on first load. On postback the hidden
                ' fields come back with the form.
                Me.txtUserId.Value = CStr(thisConn.m_state.userId)
                ' Reached only when Session("conn") is set, so the ids come from an existing
                ' connection.
                Me.txtConnId.Value = thisConn.m_state.sesId
            End If

            ' Binding happens only on first load; postbacks are not rebound here.
            Me.Page.DataBind()
        End If
    End Sub
End Class
