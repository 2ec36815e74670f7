Imports System.Web
Imports System.Web.UI
Imports CalveTra

' In the collection "Designer": its example test needs the test site, and its licence, installed in
' this process, touches no test of the collection "SqlStandIn", which runs after the others.
<Collection("Designer")>
Public Class CalveTraTreeMenuTests

    ' The page of a request; it holds the control under test and writes to the response.
    Private Class HostPage
        Inherits Page
        Public Held As Control
        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            Controls.Add(Held)
            MyBase.OnInit(e)
        End Sub
    End Class

    ' A request for page.aspx with the given query, under a test licence. Mono's pages need an application path.
    Private Shared Sub Begin(ByVal query As String, Optional ByVal trial As Boolean = False)
        AppDomain.CurrentDomain.SetData(".appPath", IO.Path.GetTempPath())
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/page.aspx", query), New HttpResponse(New IO.StringWriter()))
        Xheo.Licensing.ExtendedLicenseProvider.InstallTestLicense(New Xheo.Licensing.ExtendedLicense With {.SerialNumber = "T-1", .IsTrial = trial})
    End Sub

    ' Runs a page holding the control that make gives once the request has begun; returns what it wrote.
    Private Shared Function Serve(ByVal query As String, ByVal make As Func(Of Control), Optional ByVal trial As Boolean = False) As String
        Begin(query, trial)
        Dim page As New HostPage With {.Held = make()}
        page.ProcessRequest(HttpContext.Current)
        Return HttpContext.Current.Response.Output.ToString()
    End Function

    ' A parent "Alpha" holding "Child", and a second root "Beta".
    Private Shared Function CodeMenu() As Control
        Dim menu As New MELDENORTreeMenu With {.MenuID = "m", .PlusMinus = True}
        menu.Node = New MELDENORNode With {.Key = "a", .Text = "Alpha"}
        menu.Node = New MELDENORNode With {.Key = "a_1", .Text = "Child", .URL = "/c.aspx", .Relative = "a", .Relationship = MELDENORTreeMenu.UTMTRelationship.Child}
        menu.Node = New MELDENORNode With {.Key = "b", .Text = "Beta"}
        Return menu
    End Function

    Private Shared Function QueryOfLink(ByVal html As String, ByVal id As String) As String
        Return Text.RegularExpressions.Regex.Match(html, "ID=""" & id & """ HREF=""/page.aspx\?([^""]*)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub MenuGivenNodesByCodeRendersItsRoots()
        Dim html As String = Serve("", AddressOf CodeMenu)
        Assert.Contains(">Alpha</A>", html)
        Assert.Contains(">Beta</TD>", html)
        Assert.DoesNotContain("Child", html)
        Assert.DoesNotContain("trial", html)
    End Sub

    <Fact>
    Public Sub ParentLinkOpensItsChildrenAndClosesThemAgain()
        Dim opened As String = Serve(QueryOfLink(Serve("", AddressOf CodeMenu), "ma"), AddressOf CodeMenu)
        Assert.Contains("<A HREF=""/c.aspx""", opened)
        Assert.Contains(">Child</A>", opened)
        Dim closed As String = Serve(QueryOfLink(opened, "ma"), AddressOf CodeMenu)
        Assert.DoesNotContain("Child", closed)
        Assert.Contains(">Alpha</A>", closed)
    End Sub

    ' The page designer makes the control from the toolbox, outside any request.
    <Fact>
    Public Sub ControlMadeOutsideARequestDrawsInOne()
        Begin("")
        HttpContext.Current = Nothing
        Dim menu As Control = CodeMenu()
        Assert.Contains(">Alpha</A>", Serve("", Function() menu))
    End Sub

    ' Root-relative paths in a node's text, in any case, point into the application's folder; a "[#"
    ' with no "#]" after it is text.
    <Fact>
    Public Sub NodeTextIsDrawnUnderTheApplicationsFolder()
        Begin("")
        Dim menu As New MELDENORTreeMenu With {.MenuID = "m"}
        menu.Node = New MELDENORNode With {.Key = "a", .Text = "<IMG SRC=""/i/a.gif"">Alpha"}
        menu.Node = New MELDENORNode With {.Key = "b", .Text = "Issue [#12]"}
        ' drawn in a request to the application /shop
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("/shop", IO.Path.GetTempPath(), "page.aspx", "", New IO.StringWriter()))
        Dim html As New IO.StringWriter()
        menu.RenderControl(New HtmlTextWriter(html))
        Assert.Contains("src=""/shop/i/a.gif"">Alpha", html.ToString(), StringComparison.OrdinalIgnoreCase)
        Assert.Contains(">Issue [#12]</TD>", html.ToString())
    End Sub

    <Fact>
    Public Sub TrialLicenceShowsItsNoticeAboveTheMenu()
        Dim html As String = Serve("", AddressOf CodeMenu, True)
        Assert.StartsWith("This is a unregistered trial version", html)
        Assert.Contains(">Alpha</A>", html)
    End Sub

    ' The library's example page on the licensed test site: the sample menu from the database.
    <Fact>
    Public Sub ExamplePageShowsTheSampleMenuWithItsStyleSheet()
        Dim web As New Browser()
        Dim page As String = web.Get("samplemenu/default.aspx")
        Assert.Contains(">Products</A>", page)
        Assert.Contains("<LINK REL=""stylesheet"" HREF=""/samplemenu/styles/default.css"">", page)
        Assert.DoesNotContain("Product A", page)
        Assert.Contains(">Product A</TD>", web.Get(Text.RegularExpressions.Regex.Match(page, "ID=""samplemenu2"" HREF=""/([^""]*)""").Groups(1).Value))
    End Sub

    ' The menu script that ResServer serves for a menu name.
    Private Shared Function Script(ByVal name As String) As String
        Begin("men_name=" & HttpUtility.UrlEncode(name) & "&m_script=CalveTra.menu.js")
        Call New ResServer().ProcessRequest(HttpContext.Current)
        Return HttpContext.Current.Response.Output.ToString()
    End Function

    <Fact>
    Public Sub ResServerAnswersTheScriptWithTheMenusName()
        Dim js As String = Script("samplemenu")
        Assert.Contains("window['samplemenuUS'] = function (id, over)", js)
        Assert.DoesNotContain("#MENU#", js)
        ' a name with a quote stays inside the script's strings
        Assert.Contains("window['Bob\u0027s menuUS']", Script("Bob's menu"))
    End Sub

    <Fact>
    Public Sub ResServerRefusesAnUnknownScript()
        Begin("men_name=samplemenu&m_script=nothing.js")
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() Call New ResServer().ProcessRequest(HttpContext.Current))
        Assert.IsType(Of ArgumentException)(ex.GetBaseException())
        Assert.Contains("does not contain a resource called 'nothing.js'", ex.GetBaseException().Message)
    End Sub

End Class
