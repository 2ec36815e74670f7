' The designer's file browser, CSS tools, image list, help and resource server through the host
' (issue 10). The CSS tools and the image list work in the folders of the menu opened on
' basics_select.aspx: here the sample menu, on the SQL Server stand-in.
<Collection("Designer")>
Public Class DesignerToolsTests
    Implements IDisposable

    ''' <summary>
    ''' Shared through the "Designer" collection, so every test class there uses the same running
    ''' application; its Folder is the application's root on disk, where these tests read, write and
    ''' restore files.
    ''' </summary>
    Private ReadOnly host As DesignerHost
    Private ReadOnly web As New Browser()
    ''' <summary>
    ''' The sample menu's style folder, ending in "/" so that a file name can be appended directly;
    ''' its orig/ subfolder holds the originals that restore and delete work with, and templates/
    ''' holds the password-guarded templates.
    ''' </summary>
    Private ReadOnly styles As String
    ''' <summary>
    ''' Set before basics_select.aspx is requested, so that Dispose switches the connection back
    ''' even when opening the menu fails.
    ''' </summary>
    Private menuOpened As Boolean

    Public Sub New(ByVal host As DesignerHost)
        Me.host = host
        styles = host.Folder & "/samplemenu/styles/"
    End Sub

    ''' <summary>
    ''' The order is needed: log in first, then choose the connection through header.aspx, then open
    ''' menu 1 of table samplemenu. The CSS tools and the image list then work in that menu's
    ''' folders for the rest of the session.
    ''' </summary>
    Private Sub OpenSampleMenu()
        web.LogIn()
        web.Get("designer/header.aspx?utm_db_conn=SqlConn")
        menuOpened = True
        web.Get("designer/basics_select.aspx?basicid=1&table=samplemenu")
    End Sub

    ''' <summary>
    ''' Because the host is shared by the whole collection, the connection is switched back to
    ''' OleDbConn for the tests that follow; tests that never opened the menu skip the request.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If menuOpened Then web.Get("designer/header.aspx?utm_db_conn=OleDbConn")
    End Sub

    ' A picker's box names the opener's field that a ticked entry fills; it stays a string in the handler.
    Private Const Fill As String = "onClick=""opener.document.forms[0].elements['m\&quot;url'].value=this.value"""

    <Fact>
    Public Sub FileBrowserListsTheApplicationsFolders()
        ' box=m%22url decodes to m"url; the page writes that name into each checkbox handler with
        ' the quote as \&quot;, which is the text Fill expects.
        web.Get("designer/filebrowser.aspx?box=m%22url")
        ' Folder links carry the root as an escaped, lower-cased d parameter with "%2f" before a
        ' subfolder; the request further down sends "%2F", and the page's up link must still lead
        ' back to the bare root.
        Dim d As String = Uri.EscapeDataString(host.Folder).ToLower()
        Assert.Contains("<a href=""filebrowser.aspx?d=" & d & "%2fdesigner"" class=""entry"">designer</a>", web.Page)
        Assert.Contains("<input type=""checkbox"" name=""check"" value=""/resserver.aspx"" " & Fill & ">&nbsp;resserver.aspx", web.Page)
        Assert.Contains("<img src=""images/file.gif"">&nbsp;web.config", web.Page)
        ' At the root the up link is rendered without an href, because there is no folder above
        ' it.
        Assert.Contains("<a id=""upLink1"">", web.Page)
        web.Get("designer/filebrowser.aspx?d=" & d & "%2Fdesigner")
        Assert.Contains("<a id=""upLink1"" href=""filebrowser.aspx?d=" & d & """>Up one folder</a>", web.Page)
        Assert.Contains("value=""/designer/imagelist.aspx"" " & Fill, web.Page)
        ' An absolute folder and a "../" step out of the root both fall back to listing the root
        ' folder.
        For Each outside As String In {"%2Fetc", d & "%2F..%2F"}
            Assert.Contains("Folder: <b>" & host.Folder & "/</b>", web.Get("designer/filebrowser.aspx?d=" & outside))
        Next
    End Sub

    <Fact>
    Public Sub CssDesignerShowsSavesAndRestoresAStyleSheet()
        OpenSampleMenu()
        Assert.Contains("<a href=""csslist_designer.aspx?css=default.css&Subcss=ok"">Edit</a>", web.Get("designer/csslist_designer.aspx"))
        Try
            Assert.Contains(".default:link {", web.Get("designer/csslist_designer.aspx?css=default.css&Subcss=ok"))
            ' cssSave writes the posted CSSOutput text as the whole new content of the open sheet.
            web.Post("CSSOutput", ".default:link { color: red; }", "__EVENTTARGET", "cssSave")
            Assert.Equal(".default:link { color: red; }", IO.File.ReadAllText(styles & "default.css").Trim())
            ' cssRestore copies orig/default.css back over default.css and shows the restored
            ' sheet again, so it contains the classes that the save removed.
            web.Post("__EVENTTARGET", "cssRestore")
            Assert.Equal(IO.File.ReadAllText(styles & "orig/default.css"), IO.File.ReadAllText(styles & "default.css"))
            Assert.Contains(".defaultActive:link {", web.Page)
        Finally
            ' Runs even when an assertion fails, so that later tests find the shipped sheet.
            IO.File.Copy(styles & "orig/default.css", styles & "default.css", True)
        End Try
    End Sub

    <Fact>
    Public Sub CssDesignerMakesAddsAndDeletesStyles()
        OpenSampleMenu()
        Try
            web.Get("designer/csslist_designer.aspx")
            ' copy_new=insert makes a new sheet named after copy_style. The asserts expect its
            ' classes to be named after it (".td-teststyle", ".teststyleActive"), an identical
            ' copy under orig/, and a return to csslist_designer.aspx showing the new name.
            web.Post("copy_style", "teststyle", "copy_new", "insert", "copy_td", "yes", "copy_orig", "yes", "Second_Style", "Copy style")
            Assert.Equal("/designer/csslist_designer.aspx", web.Address.AbsolutePath)
            Assert.Contains("<strong>teststyle.css</strong>", web.Page)
            Dim made As String = IO.File.ReadAllText(styles & "teststyle.css")
            Assert.Contains(".td-teststyle {", made)
            Assert.Contains(".teststyleActive:link {", made)
            Assert.Equal(made, IO.File.ReadAllText(styles & "orig/teststyle.css"))
            ' A copy of the chosen style; csslist_designer1's Copy_Style returns to its own page.
            web.Get("designer/csslist_designer1.aspx?style=teststyle.css&Subcss=ok")
            ' copy_new=copy copies the sheet opened on this page under the new name, so the
            ' classes are renamed from teststyle to copied.
            web.Post("copy_style", "copied", "copy_new", "copy", "Second_Style", "Copy style")
            Assert.Equal("/designer/csslist_designer1.aspx", web.Address.AbsolutePath)
            Assert.Contains(".td-copied {", IO.File.ReadAllText(styles & "copied.css"))
            Assert.Contains(".copiedActive:link {", IO.File.ReadAllText(styles & "copied.css"))
            web.Get("designer/csslist_designer.aspx?addstyle=teststyle.css&Subcss=ok")
            ' Inserting style "Red" adds classes named sheet plus style (".teststyleRed") to
            ' teststyle.css only; the orig/ copy stays as it was made.
            web.Post("add_style", "Red", "add_name", "style", "Insert_Style", "Insert style")
            Assert.Contains(".teststyleRed:link {", IO.File.ReadAllText(styles & "teststyle.css"))
            Assert.DoesNotContain("Red", IO.File.ReadAllText(styles & "orig/teststyle.css"))
            ' The delestyle query first shows a confirmation form whose del_style field names the
            ' sheet; posting that form deletes both the sheet and its orig/ copy.
            Assert.Contains("name=""del_style"" value=""teststyle.css""", web.Get("designer/csslist_designer.aspx?delestyle=teststyle.css&Subcss=ok"))
            web.Post("del_style", "teststyle.css", "Delete_Style", "Delete style")
            Assert.False(IO.File.Exists(styles & "teststyle.css") OrElse IO.File.Exists(styles & "orig/teststyle.css"))
            Assert.DoesNotContain("teststyle.css", web.Page)
        Finally
            ' Removes whatever the test got as far as making; File.Delete does not throw for a
            ' file that is not there.
            For Each f As String In {"teststyle.css", "orig/teststyle.css", "copied.css"}
                IO.File.Delete(styles & f)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub CssDesignerAsksForANameAndAnOriginal()
        OpenSampleMenu()
        web.Get("designer/csslist_designer.aspx")
        ' An empty name is refused with a message, before anything is copied.
        Assert.Contains("<span id=""lblErrCopy"">Please enter a name for the copy.</span>", web.Post("copy_style", "", "Second_Style", "Copy style"))
        ' A sheet with no counterpart under orig/, so a restore has nothing to copy from.
        IO.File.WriteAllText(styles & "noorig.css", ".noorig:link { }")
        Try
            web.Get("designer/csslist_designer1.aspx?css=noorig.css&Subcss=ok")
            ' The restore reports the missing original, and the sheet is left in place.
            Assert.Contains("<span id=""lblErrMess"">No original of this style sheet was found.</span>", web.Post("__EVENTTARGET", "cssRestore"))
            Assert.True(IO.File.Exists(styles & "noorig.css"))
        Finally
            IO.File.Delete(styles & "noorig.css")
        End Try
    End Sub

    <Fact>
    Public Sub StylePickersListTheStylesWithCheckboxesAndTestStyles()
        OpenSampleMenu()
        ' With lt=default, the picker lists the plain default style with a checkbox and a Test
        ' Style link, but not defaultActive.
        web.Get("designer/csslist_ex.aspx?box=m%22url&css=default.css&lt=default")
        Assert.Contains("<link href=/samplemenu/styles/default.css rel=""stylesheet""", web.Page)
        Assert.Contains("<div  class=""ColumnDIV""><input type=""checkbox"" value=""default"" " & Fill & ">&nbsp;<a href=""csslist_ex.aspx?style=default"">Test Style</a>", web.Page)
        Assert.DoesNotContain("defaultActive", web.Page)
        Assert.Contains("<a href=""#"" class=""default"">Test style</a>", web.Get("designer/csslist_ex.aspx?style=default"))
        ' The td picker marks the entry named by td with a coloured cell.
        web.Get("designer/csslist_td.aspx?box=m%22url&css=default.css&td=td-default")
        Assert.Contains("bgcolor=""#ffcc00""><input type=""checkbox"" value=""td-default"" " & Fill & ">&nbsp;<strong>.td-default</strong>", web.Page)
        ' csslist1 previews each class of the sheet; a style link jumps to anchor a1, where that
        ' style is shown.
        web.Get("designer/csslist1.aspx?css=default.css")
        Assert.Contains("<td width=""45%"" class=""td-default"">", web.Page)
        Assert.Contains("<a href=""csslist1.aspx?style=default#a1"">Test Style</a>", web.Page)
        Assert.Contains("href=""#a1"" class=""default"">Test style</a>", web.Get("designer/csslist1.aspx?style=default"))
    End Sub

    <Fact>
    Public Sub CssTemplatesOpenOnlyWithThePassword()
        OpenSampleMenu()
        ' A template sheet that uses #style# where a real sheet has a style name.
        Dim template As String = styles & "templates/style_temp.css"
        Dim original As String = IO.File.ReadAllText(template)
        web.Get("designer/csstemplates.aspx")
        Assert.Contains("<a href=""csstemplates.aspx?css=td_temp.css&Subcss=ok"">Edit</a>", web.Page)
        ' A wrong password leaves the templates closed: the template's text is not shown, and a
        ' save does not touch the file.
        web.Post("csspass", "wrong", "SetPass", "OK")
        Try
            Assert.DoesNotContain(".#style#:link", web.Get("designer/csstemplates.aspx?css=style_temp.css&Subcss=ok"))
            web.Post("CSSOutput", ".#style#:link { color: red; }", "__EVENTTARGET", "cssSave")
            Assert.Equal(original, IO.File.ReadAllText(template))
            web.Get("designer/csstemplates.aspx")
            ' The password "css" opens the templates for the rest of the session, so the same save
            ' now changes the file.
            web.Post("csspass", "css", "SetPass", "OK")
            Assert.Contains(".#style#:link {", web.Get("designer/csstemplates.aspx?css=style_temp.css&Subcss=ok"))
            web.Post("CSSOutput", ".#style#:link { color: red; }", "__EVENTTARGET", "cssSave")
            Assert.Equal(".#style#:link { color: red; }", IO.File.ReadAllText(template).Trim())
        Finally
            ' Puts back the text read at the start, whatever happened in between.
            IO.File.WriteAllText(template, original)
        End Try
    End Sub

    <Fact>
    Public Sub ImageListUploadsIntoTheOpenFolderAndDeletes()
        OpenSampleMenu()
        ' testdir lies in m_i, the sample menu's image folder; the page shows folders relative to
        ' the menu, for example "/m_i/testdir/".
        Dim folder As String = host.Folder & "/samplemenu/m_i/testdir/"
        IO.Directory.CreateDirectory(folder)
        Try
            Assert.Contains("<a href=""imagelist.aspx?dir=testdir"">testdir</a>", web.Get("designer/imagelist.aspx"))
            ' An "&" in a folder name must be escaped as %26 in the query and as &amp; in the
            ' page.
            IO.Directory.CreateDirectory(folder & "a&b")
            Assert.Contains("<strong>/m_i/testdir/a&amp;b/</strong>", web.Get("designer/imagelist.aspx?dir=testdir%2Fa%26b"))
            ' Opening testdir makes it the folder that uploads go into and that dir=self refers
            ' to. Upload posts back this page's hidden fields.
            Assert.Contains("<strong>/m_i/testdir/</strong>", web.Get("designer/imagelist.aspx?dir=testdir&box=m%22url"))
            ' A real GIF from the designer's images, so the upload has valid image bytes.
            Upload("test.gif", IO.File.ReadAllBytes(host.Folder & "/designer/images/file.gif"))
            Assert.True(IO.File.Exists(folder & "test.gif"))
            ' The helper always sends image/gif as the content type, yet a .txt file is not saved.
            Upload("notes.txt", Text.Encoding.ASCII.GetBytes("notes"))
            Assert.False(IO.File.Exists(folder & "notes.txt"))
            ' dir=self lists the last opened folder, with delete links and picker values relative
            ' to m_i, for example "testdir/test.gif".
            Assert.Contains("<a href=""imagelist.aspx?FileDelete=test.gif&dir=self"">Delete</a>", web.Get("designer/imagelist.aspx?dir=self"))
            Assert.Contains("value=""testdir/test.gif"" " & Fill & ">", web.Page)
            ' A name that climbs out of the image folder deletes nothing.
            web.Get("designer/imagelist.aspx?FileDelete=../../styles/default.css&dir=self")
            Assert.True(IO.File.Exists(styles & "default.css"))
            web.Get("designer/imagelist.aspx?FileDelete=test.gif&dir=self")
            Assert.False(IO.File.Exists(folder & "test.gif"))
        Finally
            ' Recursive, so the uploaded file and the a&b folder go as well.
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    ' Posts the image list back as its upload form does: multipart, with the page's hidden fields.
    Private Sub Upload(ByVal name As String, ByVal bytes As Byte())
        ' A fresh GUID in "N" form (32 hex digits) gives a boundary that cannot occur in the small
        ' parts written here.
        Dim boundary As String = "tools" & Guid.NewGuid().ToString("N")
        Dim body As New IO.MemoryStream
        ' Every text part is written as UTF-8, so the strings are encoded the same way each time.
        Dim write = Sub(s As String) body.Write(Text.Encoding.UTF8.GetBytes(s), 0, Text.Encoding.UTF8.GetByteCount(s))
        ' Picks up the page's hidden fields, with their attributes in the order name, id, value,
        ' as the page renders them. The values are HTML-decoded because the page escapes them, and
        ' the server must get back the exact text.
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(web.Page, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            write("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & m.Groups(1).Value & """" & vbCrLf & vbCrLf & Net.WebUtility.HtmlDecode(m.Groups(2).Value) & vbCrLf)
        Next
        ' The named submit button tells the page which event to run: here the upload.
        write("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""CmdUpload""" & vbCrLf & vbCrLf & "Upload" & vbCrLf)
        write("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""upload""; filename=""" & name & """" & vbCrLf & "Content-Type: image/gif" & vbCrLf & vbCrLf)
        body.Write(bytes, 0, bytes.Length)
        ' Closing boundary with the trailing "--"; the CRLF before it ends the file's bytes.
        write(vbCrLf & "--" & boundary & "--" & vbCrLf)
        ' Posts to the page that is open now, with the browser's cookies, so the login, the opened
        ' menu and the chosen folder carry over. web.Page is not updated by this post.
        Dim request As Net.HttpWebRequest = CType(Net.WebRequest.Create(web.Address), Net.HttpWebRequest)
        request.Method = "POST"
        request.CookieContainer = web.Cookies
        request.ContentType = "multipart/form-data; boundary=" & boundary
        Using s As IO.Stream = request.GetRequestStream()
            body.WriteTo(s)
        End Using
        ' GetResponse throws on an error status, so a failed post fails the test; the body is
        ' never read.
        request.GetResponse().Close()
    End Sub

    <Fact>
    Public Sub HelpShowsItsTopicsAndListsTheQuickHelpByTitle()
        ' The help pages are fetched without logging in.
        Assert.Contains("<h3>Menu Designer</h3>", web.Get("help/index.aspx?help=overview"))
        Assert.Contains("<a href=""quick/index.aspx?quick=step_index"" target=""content"">", web.Get("help/default.aspx"))
        ' Lists the quick= targets of a quick-help index in page order, joined with "|", so that
        ' whole lists can be compared in one assertion.
        Dim titles = Function(query As String) String.Join("|", Text.RegularExpressions.Regex.Matches(web.Get("help/quick/index.aspx?quick=" & query), "<li><a name=""[^""]*"" href=""index.aspx\?quick=(\w+)"">").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value))
        ' pages without a title are left out, wherever the folder lists them
        Dim drafts As String() = {host.Folder & "/help/quick/q_draft.ascx", host.Folder & "/help/quick/s_draft.ascx"}
        Try
            For Each draft As String In drafts
                ' Each draft has a heading but nothing else; going by the expected lists, the q_
                ' and s_ prefixes put one draft in each index.
                IO.File.WriteAllText(draft, "<%@ Control %>" & vbLf & "<h3>Draft</h3>" & vbLf)
            Next
            Assert.Equal("q_images|q_refresh_cache|q_css|q_write_scripts", titles("quick_index"))
            Assert.Equal("s_nodes|s_new_menu|s_publish", titles("step_index"))
        Finally
            Array.ForEach(drafts, AddressOf IO.File.Delete)
        End Try
        ' A listed topic opens on its own heading.
        Assert.Contains("<h3>Refresh the cache</h3>", web.Get("help/quick/index.aspx?quick=q_refresh_cache"))
    End Sub

    <Fact>
    Public Sub ResServersAnswerFromTheirResources()
        ' The same stylesheet resource is served with "pointer" by default and with "hand" for an
        ' Internet Explorer 6 user agent.
        Assert.Contains(".udcurs { cursor: pointer; }", web.Get("designer/resserver.aspx?s_css=designer.css"))
        Dim ie As New Browser() With {.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"}
        Assert.Contains(".udcurs { cursor: hand; }", ie.Get("designer/resserver.aspx?s_css=designer.css"))
        Assert.Contains("function openImage(", web.Get("designer/resserver.aspx?s_script=designer.js"))
        Assert.StartsWith("GIF", web.Get("designer/resserver.aspx?s_img=logo.gif"))
        Assert.Contains("window['samplemenuUS'] = function (id, over)", web.Get("designer/resserver.aspx?m_script=menu.js&men_name=samplemenu"))
        Assert.Contains("getElementById('o\u0027neil' + id)", web.Get("designer/resserver.aspx?m_script=menu.js&men_name=o'neil"))
        ' The root-level server answers for the longer resource name with the same script.
        Assert.Contains("window['samplemenuUS'] = function (id, over)", web.Get("resserver.aspx?m_script=CalveTra.menu.js&men_name=samplemenu"))
        ' An unknown resource gives an error page naming it, with its quotes HTML-encoded.
        Assert.Contains("does not contain a resource called &#39;nothing.css&#39;", web.Get("designer/resserver.aspx?s_css=nothing.css"))
    End Sub

End Class
