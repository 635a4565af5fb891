''' <summary>The older tree picker (Appfunc/Scratch.aspx) of a form's tree field: its tree goes through the session's
''' local database on the connection that sign-in opened (dhRichClient3), and it takes the field's value.</summary>
<Collection("web")>
Public Class ScratchTests
    Private ReadOnly m_app As WebApp

    Public Sub New(app As WebApp)
        m_app = app
        app.Store(IO.File.ReadAllText(IO.Path.Combine(app.Root, "templates", "expense.sql")))
    End Sub

    ''' <summary>Scratch.aspx as popupTree.aspx is called, for the Region field (3) of a new expense form.</summary>
    Private Function Scratch(treeName As String) As String
        Dim b = m_app.Admin()
        Dim k = Browser.BookKey(b.Get("Appfunc/main.aspx?repref=EXP&isReadOnly=0"))
        Return b.Get("Appfunc/Scratch.aspx?k=" & k & "&treeName=" & treeName & "&id=3&value=Spain&r=4&c=2&f=f3")
    End Function

    <Fact>
    Public Sub Scratch_ShowsTheTreeOfAFormsField_AndTakesItsValue()
        Dim tree = Scratch("Regions")
        Assert.Contains("initTree(true,false,0,0,0,'3')", tree)
        Assert.Matches("(?s)<li id=""R1"" class=""nonleaf""><span>Europe</span>.*<li id=""R12"" class=""leaf""><span>Spain</span>.*>Asia<", tree)
        Assert.Matches("<input type=""text"" value=""Spain""[^>]* name=""TextBox1""", tree)
    End Sub

    <Fact>
    Public Sub Scratch_WithoutAnOpenBook_ShowsTheTemplateFieldsTree()
        Dim tree = m_app.Admin().Get("Appfunc/Scratch.aspx?k=&rtId=EXP&treeName=Regions&id=3&value=Spain&r=4&c=2&f=f3")
        Assert.Matches("(?s)<span>Europe</span>.*<span>Spain</span>.*<span>Asia</span>", tree)
    End Sub

    <Fact>
    Public Sub Scratch_UnknownTree_SaysSo_AndCloses()
        Dim page = Scratch("NoSuchTree")
        Assert.Contains("No such standard: NoSuchTree", page)
        Assert.Contains("doCancel();", page)
        Assert.DoesNotContain("<li ", page)
    End Sub
End Class
