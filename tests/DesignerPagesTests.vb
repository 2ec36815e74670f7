Imports System.Text.RegularExpressions

' The designer's menu pages through the host in SQL Server mode, as a browser uses them (issue 9's
' jobs). A test that changes data works on a menu of its own: a copy of the sample menu (menus.sql's
' rows) under its own name, with its own row in basics.
<Collection("Designer")>
Public Class DesignerPagesTests
    Implements IDisposable

    ''' <summary>
    ''' Shared, so it keeps counting across the new instance made for each test: the third NewMenu
    ''' call in a run names its copy "pagesmenu3", and no two tests share a menu.
    ''' </summary>
    Private Shared count As Integer
    Private ReadOnly host As DesignerHost
    Private ReadOnly web As New Browser()
    ''' <summary>
    ''' The current menu's name. Choose sets it, Query puts it in place of "{m}", and OpenNode puts
    ''' it in the session key of the link.
    ''' </summary>
    Private menu As String

    ''' <summary>
    ''' The login comes first because header.aspx sends a browser without the login cookie to
    ''' err.aspx. Once logged in, the header request switches the application to SQL Server, so
    ''' every test here starts in that mode.
    ''' </summary>
    Public Sub New(ByVal host As DesignerHost)
        Me.host = host
        web.LogIn()
        web.Get("designer/header.aspx?utm_db_conn=SqlConn")
    End Sub

    ' The mode belongs to the application (its cache): back to Access, as the site starts.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after every test of this class. The browser still holds its login cookies, so this
        ' header request passes the login check and puts the application back in Access mode for
        ' the other classes.
        web.Get("designer/header.aspx?utm_db_conn=OleDbConn")
    End Sub

    ' A new copy of the sample menu, chosen from the list. Its m_id and keys: 1 '1', 2 '2', 3 '2_1', 4 '2_2', 5 '3', 6 '3_1'.
    Private Sub NewMenu()
        ' The copy is made before Choose, because Choose looks up the copy's own row in basics.
        count += 1
        menu = "pagesmenu" & count
        SqlStandIn.CopySample(menu)
        Choose(menu)
    End Sub

    Private Sub Choose(ByVal name As String)
        menu = name
        ' Does what a link in the menu list does (compare the basicid/table link checked below).
        ' For samplemenu, Query gives "1", so the request is
        ' basics_select.aspx?basicid=1&table=samplemenu.
        web.Get("designer/basics_select.aspx?basicid=" & Query("SELECT b_id FROM basics WHERE b_menu = '" & name & "'") & "&table=" & name)
    End Sub

    ' content.aspx for a node, as the menu frame's link opens it.
    Private Sub OpenNode(ByVal id As Integer, ByVal key As String)
        ' id is the node's m_id and key its m_child. For menu samplemenu with node 3 this sends
        ' iid=3&ssamplemenu=2_1, the same query the menu frame's link carries.
        web.Get("designer/content.aspx?iid=" & id & "&s" & menu & "=" & key)
    End Sub

    ' The rows a statement gives, "," between rows and "|" between columns; "{m}" stands for the menu's table.
    Private Function Query(ByVal sql As String) As String
        ' Call this only after menu is set. A result of two rows with two columns reads as
        ' "2_1|1,2_2|2".
        Return SqlStandIn.Query(sql.Replace("{m}", menu))
    End Function

    ' Posts the last page's form as a browser sends it (its fields' values, checked boxes, chosen options), then the pairs given.
    Private Function Submit(ParamArray fields As String()) As String
        ' A flat list of name, value, name, value. Browser.Post assigns each pair into a
        ' collection by name, so a later pair with the same name replaces an earlier one.
        Dim form As New List(Of String)
        For Each tag As Match In Regex.Matches(web.Page, "<input\b[^>]*>")
            Dim type As String = Regex.Match(tag.Value, "type=""(\w+)""").Groups(1).Value
            ' Submit buttons are left out, so only the button named in fields fires. Check boxes
            ' and radio buttons go only when checked, and every other input goes with its shown
            ' value.
            If type <> "submit" AndAlso (tag.Value.Contains(" checked") OrElse (type <> "checkbox" AndAlso type <> "radio")) Then
                ' An input without a value attribute sends an empty value. The value is
                ' HTML-decoded, as a browser sends the text rather than its entities.
                form.AddRange({Regex.Match(tag.Value, "name=""([^""]*)""").Groups(1).Value, Net.WebUtility.HtmlDecode(Regex.Match(tag.Value, "value=""([^""]*)""").Groups(1).Value)})
            End If
        Next
        ' This only matches a select with just a name and exactly two one-word options. It sends
        ' the second option when that option carries " selected", and the first one otherwise, as
        ' a browser does when nothing is chosen.
        For Each sel As Match In Regex.Matches(web.Page, "<select name=""(\w+)""><option>(\w+)</option><option( selected)?>(\w+)<")
            form.AddRange({sel.Groups(1).Value, sel.Groups(If(sel.Groups(3).Success, 4, 2)).Value})
        Next
        ' The pairs given come last, so they replace any scraped value of the same name.
        form.AddRange(fields)
        Return web.Post(form.ToArray())
    End Function

    <Fact>
    Public Sub ChoosingAMenuSetsTheSessionAndLoadsBasicsAndHeader()
        ' Before any menu is chosen, the list shows samplemenu's link and its path.
        Assert.Contains("table=samplemenu"">samplemenu</a></td><td>/samplemenu</td>", web.Get("designer/basics_select.aspx"))
        ' Once chosen, the session holds the menu: the answer loads basics and the header into
        ' their frames, and header, basics and login_ok all name it.
        Choose("samplemenu")
        Assert.Contains("content('basics.aspx');header('header.aspx');", web.Page)
        Assert.Contains("<td class=""DataTD""><a href=""basics_select.aspx?basicid=1&amp;table=samplemenu"">", web.Page)
        Assert.Contains("<span id=""strDBTab"">samplemenu</span>", web.Get("designer/header.aspx"))
        Assert.Contains("<h3>Basics of samplemenu</h3>", web.Get("designer/basics.aspx"))
        Assert.Contains("href=""basics_select.aspx?basicid=1&amp;table=samplemenu&amp;goback=no""", web.Get("designer/login_ok.aspx"))
    End Sub

    <Fact>
    Public Sub BasicsAreShownFromTheRowAndAnUpdateSavesThem()
        NewMenu()
        ' A fresh copy starts with the sample's white table background.
        Assert.Contains("<input name=""b_tablebgcolor"" value=""#FFFFFF"">", web.Get("designer/basics.aspx"))
        ' The check boxes break, extra and reverse, b_link and p2i carry no columns of their own.
        ' Their values are stored at the end of a neighbouring text column, as the next query
        ' shows.
        Submit("b_tablebgcolor", "#000000", "break", "#bm", "extra", "#c", "reverse", "#re", "b_querystring", "x=1", "b_link", "#link", "b_frameset", "True", "b_contentframe", "main", "p2i", "#p2i", "Update", "Save")
        Assert.Contains("header('header.aspx');menu('menu.aspx?", web.Page)
        ' Each column gains its flags: b_tablewidth 180 becomes "180#bm#c#re", b_querystring
        ' becomes "x=1#link00000", and b_contentframe becomes "main#p2i".
        Assert.Equal("#000000|180#bm#c#re|x=1#link00000|True|main#p2i", Query("SELECT b_tablebgcolor, b_tablewidth, b_querystring, b_frameset, b_contentframe FROM basics WHERE b_menu = '{m}'"))
        ' shown again as saved
        Assert.Contains("<input name=""b_tablewidth"" value=""180"">", web.Page)
        ' When shown, the flags are split off again: the width reads 180 alone, and the boxes come
        ' back checked.
        Assert.Contains("value=""#bm"" checked>", web.Page)
        Assert.Contains("value=""#link"" checked>", web.Page)
        Assert.Contains("<input name=""b_contentframe"" value=""main""> <input type=""checkbox"" name=""p2i"" value=""#p2i"" checked>", web.Page)
        ' and saved again as it is shown
        Submit("Update", "Save")
        ' Posting the page unchanged must join the same flags again, so a save followed by a
        ' reload leaves the row as it was.
        Assert.Equal("main#p2i", Query("SELECT b_contentframe FROM basics WHERE b_menu = '{m}'"))
    End Sub

    <Fact>
    Public Sub FramesetWithoutContentFrameIsNotSaved()
        NewMenu()
        web.Get("designer/basics.aspx")
        ' The page refuses the save with its message. The row keeps both its old values, including
        ' the background colour posted in the same request.
        Assert.Contains("<span id=""Message"">Please enter the name of the content frame.</span>", Submit("b_frameset", "True", "b_tablebgcolor", "#000000", "Update1", "Save"))
        Assert.Equal("False|#FFFFFF", Query("SELECT b_frameset, b_tablebgcolor FROM basics WHERE b_menu = '{m}'"))
    End Sub

    <Fact>
    Public Sub NewPathWritesTheMenuScriptsNewCssFileRenamesTheNodesCssAndDhtmlMeasuresTheOutput()
        NewMenu()
        ' Node 1 gets both images, so the written script has a Preload list to check.
        Query("UPDATE {m} SET m_image = 'a.gif', m_eximage = 'ax.gif' WHERE m_id = 1")
        web.Get("designer/basics.aspx")
        Submit("b_path", "/shop", "b_cssfile", "blue.css", "b_ie_dhtmlmenu", "True", "Update", "Save")
        Dim scripts As String = host.Folder & "/scripts/" & menu
        ' The script's path is b_path followed by "/m_i/", and Preload lists each node image and
        ' expanded image.
        Assert.Contains("var " & menu & "Path = '/shop/m_i/';" & vbLf & "var " & menu & "Preload = new Array(""a.gif"",""ax.gif"");", IO.File.ReadAllText(scripts & "_default.js"))
        Assert.Contains("function " & menu & "KD(nested, level, key) {", IO.File.ReadAllText(scripts & "_dhtml.js"))
        ' DISTINCT gives the single row "blue" only when every node took the file name without
        ' ".css".
        Assert.Equal("blue", Query("SELECT DISTINCT m_css FROM {m}"))
        ' After the save, the header shows the menu's output size in kilobytes.
        Assert.Matches("value=""Output: [\d.]+ kb""", web.Get("designer/header.aspx"))
    End Sub

    <Fact>
    Public Sub RootNodesAreInsertedAsTextAndAsImage()
        NewMenu()
        web.Get("designer/parent_insert.aspx")
        ' Each successful insert answers with a reload of the menu frame.
        Assert.Contains("parent.menu.location.reload();", web.Post("node", "text", "n_text", "News", "InsText", "Insert text node"))
        web.Post("node", "image", "n_image", "Logo", "m_image", "l.gif", "m_eximage", "lx.gif", "InsImage", "Insert image node")
        ' the next number after the roots' highest m_lfd; the basics' css for text only
        Assert.Equal("4|0|4|News|default||,5|0|5|~img-Logo||l.gif|lx.gif", Query("SELECT m_lfd, m_parent, m_child, m_text, m_css, m_image, m_eximage FROM {m} WHERE m_id > 6"))
    End Sub

    <Fact>
    Public Sub ChildNodesAreInsertedUnderTheChosenNodeWithTheNextKey()
        NewMenu()
        ' The parent gets a URL and a member, so the test can see the child take the member and
        ' the parent lose the URL.
        Query("UPDATE {m} SET m_url = 'p.aspx', m_member = 'shop' WHERE m_id = 2")
        ' Makes Products (key "2") the chosen node that child_insert.aspx inserts under.
        OpenNode(2, "2")
        Assert.Contains("<h3>Insert a child node under Products</h3>", web.Get("designer/child_insert.aspx"))
        Assert.Contains("parent.menu.location.reload();", web.Post("node", "text", "n_text", "Product C", "InsText", "Insert text node"))
        web.Post("node", "image", "n_image", "Logo", "m_image", "l.gif", "m_eximage", "lx.gif", "InsImage", "Insert image node")
        ' its root's m_lfd, the parent's member; the parent, now a parent, loses its URL
        Assert.Equal("2|2|2_3|Product C|default||shop,2|2|2_4|~img-Logo||l.gif|shop", Query("SELECT m_lfd, m_parent, m_child, m_text, m_css, m_image, m_member FROM {m} WHERE m_id > 6"))
        ' A node that has become a parent keeps no URL.
        Assert.Equal("", Query("SELECT m_url FROM {m} WHERE m_id = 2"))
    End Sub

    <Theory>
    <InlineData("parent_insert.aspx")>
    <InlineData("child_insert.aspx")>
    Public Sub EmptyTextAndImageNodeWithoutBothImagesAreRefused(ByVal page As String)
        NewMenu()
        ' child_insert.aspx needs a chosen node. Both cases open the same node, so they differ
        ' only in the page.
        OpenNode(2, "2")
        web.Get("designer/" & page)
        Assert.Contains("<span id=""Message"">Please enter a node text.</span>", web.Post("node", "text", "n_text", "", "InsText", "Insert text node"))
        Assert.Contains("<span id=""Message1"">Please choose an image and an expanded image.</span>", web.Post("node", "image", "m_image", "l.gif", "InsImage", "Insert image node"))
        ' The text message from the first post is empty again after the image post.
        Assert.Contains("<span id=""Message""></span>", web.Page)
        ' Still the copy's six rows: neither refusal inserted anything.
        Assert.Equal("6", Query("SELECT COUNT(*) FROM {m}"))
    End Sub

    <Theory>
    <InlineData("parent_insert_power.aspx", "4|0|A,5|0|Node - 2")>
    <InlineData("child_insert_power.aspx", "2_3|2|A,2_4|2|Node - 2")>
    Public Sub PowerInsertAddsTheNodesOfItsBoxes(ByVal page As String, ByVal nodes As String)
        NewMenu()
        OpenNode(2, "2")
        web.Get("designer/" & page)
        ' The SBox post only draws one text box per node asked for (n_text1, n_text2).
        Assert.Contains("<input name=""n_text2""", web.Post("anz", "2", "SBox", "OK"))
        ' Box 2 is left empty and gets the default text "Node - 2". The keys follow the roots'
        ' last number (4, 5) or Products' last child (2_3, 2_4).
        Assert.Contains("parent.menu.location.reload();", web.Post("anz", "2", "n_text1", "A", "Update", "Insert nodes"))
        Assert.Equal(nodes, Query("SELECT m_child, m_parent, m_text FROM {m} WHERE m_id > 6"))
    End Sub

    <Theory>
    <InlineData("parent_insert_power.aspx")>
    <InlineData("child_insert_power.aspx")>
    Public Sub PowerInsertOfMoreThanPINodesIsRefused(ByVal page As String)
        NewMenu()
        OpenNode(2, "2")
        web.Get("designer/" & page)
        ' Eleven is refused, while two is accepted in the test above. The refusal draws no boxes.
        Assert.Contains("<span id=""ErrMess"">Too many nodes at once.</span>", web.Post("anz", "11", "SBox", "OK"))
        Assert.DoesNotContain("n_text1", web.Page)
        web.Post("anz", "1", "SBox", "OK")
        ' The count is checked again on the insert itself, not only when the boxes are drawn.
        Assert.Contains("<span id=""ErrMess"">Too many nodes at once.</span>", web.Post("anz", "11", "Update", "Insert nodes"))
        Assert.Equal("6", Query("SELECT COUNT(*) FROM {m}"))
    End Sub

    <Fact>
    Public Sub NodeUpdateSavesItsFieldsButNotAnImageTextWithoutImages()
        NewMenu()
        OpenNode(3, "2_1")
        ' The heading gives the node's text, key and number of children.
        Assert.Contains("<h3>Node Product A (2_1, 0 children)</h3>", web.Page)
        Submit("m_text", "Product X", "m_url", "x.aspx", "m_tooltip", "Tip", "m_urlstring", "true", "m_ts", "12", "update", "Save")
        Assert.Contains("header('header.aspx');menu('menu.aspx?", web.Page)
        Assert.Equal("Product X|x.aspx|Tip|true|12", Query("SELECT m_text, m_url, m_tooltip, m_urlstring, m_ts FROM {m} WHERE m_id = 3"))
        ' An image text ("~img-" prefix) with only one of the two images is refused, and the text
        ' saved by the previous post stays.
        Assert.Contains("You must set Image and Expanded Image !", Submit("m_text", "~img-X", "m_image", "x.gif", "update", "Save"))
        Assert.Equal("Product X", Query("SELECT m_text FROM {m} WHERE m_id = 3"))
    End Sub

    <Fact>
    Public Sub NodesSortManuallyUpDownAndAutomatically()
        NewMenu()
        OpenNode(3, "2_1")
        ' Manual sorting numbers the siblings under parent "2" by key as 1 and 2. Down and Up swap
        ' the chosen node with its neighbour, and automatic sorting sets both back to 0.
        Submit("Sort", "Sort manually")
        Assert.Equal("2_1|1,2_2|2", Query("SELECT m_child, m_sort FROM {m} WHERE m_parent = '2' ORDER BY m_child"))
        Submit("Down", "Down")
        Assert.Equal("2_1|2,2_2|1", Query("SELECT m_child, m_sort FROM {m} WHERE m_parent = '2' ORDER BY m_child"))
        Submit("Up", "Up")
        Assert.Equal("2_1|1,2_2|2", Query("SELECT m_child, m_sort FROM {m} WHERE m_parent = '2' ORDER BY m_child"))
        Submit("DelS", "Sort automatically")
        Assert.Equal("2_1|0,2_2|0", Query("SELECT m_child, m_sort FROM {m} WHERE m_parent = '2' ORDER BY m_child"))
    End Sub

    <Fact>
    Public Sub DroppingANodeTakesItsChildrenAndReloadsTheMenu()
        NewMenu()
        OpenNode(2, "2")
        ' The first button only asks, showing a cancel button. The second deletes Products along
        ' with 2_1 and 2_2, leaving 1, 3 and 3_1.
        Assert.Contains("name=""DropCancel""", Submit("OneDropTab", "Delete node"))
        Assert.Contains("content('drop_node.aspx');", Submit("DropTab", "Delete node and children"))
        Assert.Equal("1,3,3_1", Query("SELECT m_child FROM {m} ORDER BY m_child"))
        web.Get("designer/drop_node.aspx")
        Assert.Contains("menu('menu.aspx');", web.Post("Reload", "Reload"))
    End Sub

    <Fact>
    Public Sub MemberAndValuesGoToTheBranchAllNodesTheLevelParentsOrChildren()
        NewMenu()
        OpenNode(2, "2")
        ' A member goes to the chosen node and its whole branch.
        Submit("m_member", "shop", "Mem", "Set member")
        Assert.Equal("2,2_1,2_2", Query("SELECT m_child FROM {m} WHERE m_member = 'shop' ORDER BY m_child"))
        Submit("m_css", "blue", "cssall", "all")
        Assert.Equal("blue", Query("SELECT DISTINCT m_css FROM {m}"))
        ' "level" means the chosen node's level: for node 2 that is the roots 1, 2 and 3.
        Submit("m_css", "red", "csslevel", "level")
        Assert.Equal("1,2,3", Query("SELECT m_child FROM {m} WHERE m_css = 'red' ORDER BY m_child"))
        ' "parent" reaches the nodes that have children (2 and 3). "children" reaches every node
        ' without children, which includes root 1, as the expected row "1|c.gif" shows.
        Submit("m_image", "p.gif", "imagelevel_p", "parent")
        Submit("m_image", "c.gif", "imagelevel_c", "children")
        Assert.Equal("1|c.gif,2|p.gif,2_1|c.gif,2_2|c.gif,3|p.gif,3_1|c.gif", Query("SELECT m_child, m_image FROM {m} ORDER BY m_child"))
    End Sub

    <Fact>
    Public Sub ShowAscxShowsTheMenusControlFileOrThatItIsMissing()
        Choose("samplemenu")
        ' The control file is shown HTML-encoded. An unknown name gives the "could not be read"
        ' message instead.
        Assert.Contains("&lt;%@ Control Inherits=&quot;CalveTra.SqlMenu&quot; %&gt;", web.Get("designer/show_ascx.aspx?ascx=samplemenu"))
        Assert.Contains("<span id=""lblCSSOutput"">could not be read.</span>", web.Get("designer/show_ascx.aspx?ascx=nosuch"))
    End Sub

    <Fact>
    Public Sub CacheRefreshNewGuidAndMenuScripts()
        Choose("samplemenu")
        Assert.Contains("The menu's pages keep its nodes in the web server's cache", web.Get("designer/remove_cache.aspx?action=refcache"))
        Assert.Contains("CalveTrasamplemenu, CalveTraBasicssamplemenu removed from the cache.", web.Post("submit", "Refresh cache"))
        ' The new GUID is captured as ".MELDENOR-GUID-" followed by 36 characters, then looked for
        ' in the control file's script tag.
        Dim guid As String = Regex.Match(web.Post("submit1", "Write new GUID in samplemenu.ascx"), "samplemenu.ascx has a new GUID:<br>""(\.MELDENOR-GUID-[0-9a-f-]{36})""").Groups(1).Value
        Assert.Contains("&amp;" & guid & """ ></script>", IO.File.ReadAllText(host.Folder & "/samplemenu/menus_sql/samplemenu.ascx"))
        ' The script file is deleted first, so its presence afterwards shows that "Write scripts"
        ' wrote it.
        IO.File.Delete(host.Folder & "/scripts/samplemenu_default.js")
        web.Get("designer/remove_cache.aspx?action=writescripts")
        Assert.Contains("samplemenu_default.js & samplemenu_dhtml.js written.", web.Post("submit2", "Write scripts"))
        Assert.Contains("function samplemenuUS(id, over) {", IO.File.ReadAllText(host.Folder & "/scripts/samplemenu_default.js"))
    End Sub

    <Fact>
    Public Sub EditMenuLinkOpensTheTreeWhoseNodesOpenInContent()
        ' An unknown name in sess leaves no menu selected. samplemenu loads the header and the
        ' menu frame.
        Assert.Contains("<span id=""Msg"">No menu selected</span>", web.Get("designer/db_schema.aspx?sess=nosuch"))
        Assert.Contains("header('header.aspx');menu('menu.aspx');", web.Get("designer/db_schema.aspx?sess=samplemenu"))
        menu = "samplemenu"
        web.Get("designer/menu.aspx")
        Assert.Contains(">Home</A>", web.Page)
        Assert.DoesNotContain("Product A", web.Page)
        Dim expand As String = Regex.Match(web.Page, "<A ID=""samplemenu2"" HREF=""([^""]*)""").Groups(1).Value
        ' The expand link's HREF is HTML-encoded and root-relative. Decoding it and dropping the
        ' leading "/" makes it a path that Browser.Get resolves under the site.
        Assert.Contains(">Product A</A>", web.Get(Net.WebUtility.HtmlDecode(expand).Substring(1)))
        Dim link As String = Regex.Match(web.Page, "<A HREF=""(content\.aspx\?[^""]*)"" [^>]*ID=""2_1"" +TARGET=""content""").Groups(1).Value
        ' The node link in the tree carries the same key/iid pair that OpenNode builds.
        Assert.Contains("ssamplemenu=2_1&iid=3", link)
        Assert.Contains("<h3>Node Product A (2_1, 0 children)</h3>", web.Get("designer/" & link))
    End Sub

    <Fact>
    Public Sub MenuFrameIndentsByTheMenusTreeSpaceAndShowsImageNodes()
        NewMenu()
        ' The tree space is 30, and the node 2_1_1 is added under Product A so that a third level
        ' exists.
        Query("UPDATE basics SET b_treespace = 30 WHERE b_menu = '{m}'")
        Query("UPDATE {m} SET m_text = '~img-Home', m_image = 'a.gif', m_eximage = 'ax.gif' WHERE m_id = 1")
        Query("INSERT INTO {m} (m_lfd, m_parent, m_child, m_sort, m_text) VALUES (2, '2_1', '2_1_1', 0, 'Part')")
        ' db_schema.aspx puts the copy in the session before menu.aspx draws it. The query "2,2_1"
        ' opens both parents.
        web.Get("designer/db_schema.aspx?sess=" & menu)
        web.Get("designer/menu.aspx?" & menu & "=2,2_1")
        ' At the third level, the expected spacer is 31 pixels wide for a tree space of 30.
        Assert.Matches("<IMG SRC=""/" & menu & "/m_i/sys/sp.gif"" +WIDTH=""31"" [^>]*><IMG SRC=""/" & menu & "/m_i/sys/f.gif"" ID=""" & menu & "2_1_1pm""", web.Page)
        Assert.Contains("<IMG SRC=""/" & menu & "/m_i/a.gif"" name=""image""", web.Page)
    End Sub

    <Fact>
    Public Sub ManyNodeAndBasicsViewsInARowAllAnswer()
        Choose("samplemenu")
        ' 110 rounds of a node view and a basics view, all of which must answer with their page.
        For i As Integer = 1 To 110
            Assert.Contains("<h3>Node Product A (2_1, 0 children)</h3>", web.Get("designer/content.aspx?iid=3&ssamplemenu=2_1"))
            Assert.Contains("<h3>Basics of samplemenu</h3>", web.Get("designer/basics.aspx"))
        Next
    End Sub

    <Fact>
    Public Sub HeaderShowsTheSizeOfTheMenusOutput()
        ' m_size.aspx draws the named menu even for a new browser that has not logged in.
        Assert.Contains(">Home<", New Browser().Get("designer/m_size.aspx?table=samplemenu"))
        Choose("samplemenu")
        web.Get("designer/header.aspx")
        ' The regex's Value is the whole match, which is empty when the button's text is missing.
        Dim size As String = Regex.Match(web.Post("size1", "Output: "), "value=""Output: [\d.]+ kb""").Value
        Assert.NotEqual("", size)
        ' the same after the header was loaded with a query of its own
        web.Get("designer/header.aspx?refresh=frames")
        Assert.Contains(size, web.Post("size1", "Output: "))
    End Sub

End Class
