Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports FenriTo

' FenriTo's tree menu on a page of the designer's menu frame; each request is a new context, the
' next one carrying the query of a link the last one rendered.
<Collection("SqlStandIn")>
Public Class FenriToTreeMenuTests
    Implements IDisposable

    ' What an ASP.NET host sets for its application; without it Mono's Page cannot find its configuration.
    Shared Sub New()
        ' "/" is the virtual root and the test's base directory is the physical one.
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    Public Sub New()
        ' xUnit makes a new instance for each test, so every test runs with a test licence
        ' installed, and Dispose removes it again.
        Xheo.Licensing.ExtendedLicenseProvider.InstallTestLicense(New Xheo.Licensing.ExtendedLicense With {.SerialNumber = "test"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Xheo.Licensing.ExtendedLicenseProvider.InstallTestLicense(Nothing)
    End Sub

    ' Two roots with one child each, as the menu table "m1" holds them; home stands for the first root.
    Private Shared Function Render(ByVal query As String, Optional ByVal designer As Boolean = False, Optional ByVal home As MELDENORNode = Nothing, Optional ByVal file As String = "designer/menu.aspx") As String
        ' Every call builds a new HttpContext from the page file and query, so the only menu state
        ' that reaches a render is what the query carries.
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest(file, query, New IO.StringWriter()))
        ' PlusMinus adds the open and close images (pl.gif, mi.gif) beside parents; FrameSet
        ' follows designer.
        Dim menu As New MELDENORTreeMenu With {.MenuID = "m1", .Path = "/menus", .PlusMinus = True, .FrameSet = designer, .ContentFrame = "content"}
        ' Each assignment to Node adds one node; these four give roots 1 and 2 with children 1_1
        ' and 2_1, and home, when given, replaces the first root.
        menu.Node = If(home, New MELDENORNode With {.Key = "1", .Text = "Home", .IID = "7"})
        menu.Node = New MELDENORNode With {.Key = "2", .Text = "Shop", .IID = "8"}
        menu.Node = New MELDENORNode With {.Key = "1_1", .Text = "News", .IID = "9", .Relative = "1", .Relationship = MELDENORTreeMenu.UTMTRelationship.utmtrSiblings}
        menu.Node = New MELDENORNode With {.Key = "2_1", .Text = "Cart", .IID = "10", .Relative = "2", .Relationship = MELDENORTreeMenu.UTMTRelationship.utmtrSiblings}
        For Each node As MELDENORNode In menu.Nodes
            ' In designer mode every node links to content.aspx in the content frame, which is
            ' where the iid and sm1 query comes from.
            If designer Then node.URL = "content.aspx" : node.URLString = "true" : node.Target = "content"
        Next
        ' The menu is placed on a Page before it renders, as it would be in a real request.
        Dim page As New Page()
        page.Controls.Add(menu)
        Dim html As New IO.StringWriter()
        menu.RenderControl(New HtmlTextWriter(html))
        Return html.ToString()
    End Function

    ' The query of the link that opens or closes the node.
    Private Shared Function Toggle(ByVal html As String, ByVal key As String) As String
        ' Anchor IDs are "m1" followed by the key, so key "1" finds ID="m11"; the HREF is decoded
        ' from its HTML form before the query is cut out.
        Dim href As String = HttpUtility.HtmlDecode(Regex.Match(html, "<A ID=""m1" & key & """ HREF=""([^""]*)""").Groups(1).Value)
        ' The toggle link points back to the page being rendered, with the open state in its
        ' query.
        Assert.StartsWith("/designer/menu.aspx?", href)
        Return href.Substring(href.IndexOf("?") + 1)
    End Function

    <Fact>
    Public Sub RendersTheRootsOnly()
        Dim html As String = Render("")
        Assert.Contains(">Home<", html)
        Assert.Contains(">Shop<", html)
        Assert.DoesNotContain("News", html)
        Assert.Contains("/menus/m_i/sys/pl.gif", html)
    End Sub

    <Fact>
    Public Sub ParentLinkOpensItsChildrenAndThenClosesThem()
        Dim opened As String = Render(Toggle(Render(""), "1"))
        Assert.Contains(">News<", opened)
        Assert.Contains("sys/mi.gif", opened)
        Dim closed As String = Render(Toggle(opened, "1"))
        Assert.DoesNotContain("News", closed)
        Assert.Contains(">Home<", closed)
    End Sub

    <Fact>
    Public Sub OpenBranchStaysOpenWhenAnotherNodeIsOpened()
        ' The second toggle is taken from a page that already has node 1 open, so its query must
        ' keep that state while opening node 2.
        Dim both As String = Render(Toggle(Render(Toggle(Render(""), "1")), "2"))
        Assert.Contains(">News<", both)
        Assert.Contains(">Cart<", both)
    End Sub

    <Fact>
    Public Sub NodeLinkOpensContentPageForThatNode()
        Dim html As String = Render(Toggle(Render("", True), "1"), True)
        ' The child 1_1 only has a link once its parent is open.
        Dim link As Match = Regex.Match(html, "<A HREF=""(content\.aspx\?[^""]*)""[^>]*ID=""1_1""[^>]*>")
        Assert.True(link.Success, html)
        Assert.Contains("TARGET=""content""", link.Value)
        Dim query = HttpUtility.ParseQueryString(link.Groups(1).Value.Substring("content.aspx?".Length))
        ' iid carries the node's IID and sm1 carries its key.
        Assert.Equal("9", query("iid"))
        Assert.Equal("1_1", query("sm1"))
    End Sub

    <Fact>
    Public Sub NodeTextAndAddressReachThePageAsGiven()
        ' Text that looks like markup or image syntax is rendered just as given.
        Assert.Contains(">Sale [#new.gif<", Render("", home:=New MELDENORNode With {.Key = "1", .Text = "Sale [#new.gif"}))
        ' "~" links to the page itself, here one whose name holds a quote
        Assert.Contains("<A HREF=""/6&quot; pipes.aspx""", Render("", home:=New MELDENORNode With {.Key = "1", .Text = "Home", .URL = "~"}, file:="6"" pipes.aspx"))
    End Sub

    <Fact>
    Public Sub ChildAddedWithoutRelationshipIsPlacedUnderItsParent()
        Dim nodes As New MELDENORNodes
        nodes.Add(New MELDENORNode With {.Key = "1"})
        nodes.Add(New MELDENORNode With {.Key = "1_1", .Relative = "1"})
        nodes.Add(New MELDENORNode With {.Key = "1_2", .Relative = "1", .Relationship = MELDENORTreeMenu.UTMTRelationship.utmtrSiblings})
        ' 1_1 has no relationship, yet it is listed after its parent 1 and before its sibling 1_2.
        Assert.Equal({"1", "1_1", "1_2"}, nodes.Cast(Of MELDENORNode).Select(Function(n) n.Key))
    End Sub

    ' The control made with no request, as a designer places it.
    <Fact>
    Public Sub SetNavSendsTheFrameToThePageWithItsQuery()
        HttpContext.Current = Nothing
        ' In the expected line, the frame "content" and the page "content.aspx" come out of the
        ' two arguments, and the query follows after "?".
        Assert.Contains("parent.content.location.href = 'content.aspx?iid=7';", New MELDENORTreeMenu().SetNav("content#p2i", "1-content.aspx", "iid=7"))
    End Sub

End Class
