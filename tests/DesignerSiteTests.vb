' The designer's site through its host, as a browser uses it (issue 7's jobs).
<Collection("Designer")>
Public Class DesignerSiteTests

    ''' <summary>
    ''' Gives the tests the port of the unlicensed site and the licensed site's folder.
    ''' </summary>
    Private ReadOnly host As DesignerHost
    ''' <summary>
    ''' A new browser for each test, which starts without cookies and so is not logged in.
    ''' </summary>
    Private ReadOnly web As New Browser()

    Public Sub New(ByVal host As DesignerHost)
        Me.host = host
    End Sub

    <Fact>
    Public Sub UnlicensedStartEndsOnTheLicenceErrorPage()
        ' Unlicensed() starts the second site on its first call. Browser follows the redirect, so
        ' Address is the page the request ended on.
        Dim shipped As New Browser(host.Unlicensed())
        shipped.Get("designer/default.aspx")
        Assert.Equal("/designer/error.aspx", shipped.Address.AbsolutePath)
        Assert.Contains("No valid licence was found for the menu designer.", shipped.Page)
    End Sub

    <Fact>
    Public Sub LicensedStartShowsTheFrameset()
        web.Get("designer/default.aspx")
        Assert.Contains("<iframe name=""header"" src=""header.aspx""", web.Page)
        ' The frame height of 480 matches IframeHeight in web.config, which the config editor test
        ' reads.
        Assert.Contains("<iframe name=""menu"" src=""start_menu.aspx"" width=""200"" height=""480""", web.Page)
        Assert.Contains("<iframe name=""content"" src=""start_content.aspx"" width=""100%"" height=""480""", web.Page)
        Assert.Contains("function QuickUp(q)", web.Page)
    End Sub

    <Fact>
    Public Sub NoScriptAndOldNetscapeGetTheirMessages()
        ' The noscript query and a version 4 Netscape user agent each get a message page instead
        ' of the frameset.
        Assert.Contains("You must activate Javascript in your browser!", web.Get("designer/default.aspx?utm_noscript=true"))
        Assert.DoesNotContain("<iframe", web.Page)
        Dim netscape As New Browser() With {.UserAgent = "Mozilla/4.78 [en] (Windows NT 5.0; U)"}
        Assert.Contains("This browser version is not supported !", netscape.Get("designer/default.aspx"))
        Assert.DoesNotContain("<iframe", netscape.Page)
    End Sub

    <Fact>
    Public Sub RightLoginSetsTheCookiesAndSendsTheMenuFrameToLoginOk()
        web.LogIn()
        ' Both cookies have 32 lowercase hex digits, a dash, then 64 uppercase hex digits.
        Assert.Matches("^[0-9a-f]{32}-[0-9A-F]{64}$", web.Cookie("utmlogin_ok"))
        Assert.Matches("^[0-9a-f]{32}-[0-9A-F]{64}$", web.Cookie("utmcookie"))
        Assert.Contains("header('header.aspx');menu('login_ok.aspx');", web.Page)
    End Sub

    <Fact>
    Public Sub WrongLoginShowsItsMessage()
        Assert.Contains("<span id=""Msg"">Wrong user name or password.</span>", web.LogIn("admin", "wrong"))
        ' A wrong password sets no login cookie.
        Assert.Null(web.Cookie("utmlogin_ok"))
    End Sub

    <Fact>
    Public Sub HeaderWithoutTheLoginCookieShowsErr()
        web.Get("designer/header.aspx")
        Assert.Equal("/designer/err.aspx", web.Address.AbsolutePath)
        Assert.Contains("You are not logged in.", web.Page)
    End Sub

    <Fact>
    Public Sub SelfMadeLoginCookiesAndPostBacksWithoutTheLoginAreRefused()
        Dim site As New Uri("http://127.0.0.1:" & DesignerHost.Port & "/")
        ' Cookies with plain values such as "login" and "admin" must not count as a login on any
        ' of the three pages.
        web.Cookies.Add(site, New Net.Cookie("utmlogin_ok", "login"))
        web.Cookies.Add(site, New Net.Cookie("utmcookie", "admin"))
        For Each page As String In {"header.aspx", "basics.aspx", "lic_data.aspx?action=config"}
            web.Get("designer/" & page)
            Assert.Equal("/designer/err.aspx", web.Address.AbsolutePath)
        Next
        web.LogIn()
        ' Switches to SQL Server mode and then opens the CSS editor for samplemenu, so that the
        ' post below is a real postback of that page.
        web.Get("designer/header.aspx?utm_db_conn=SqlConn")
        Try
            web.Get("designer/basics_select.aspx?basicid=1&table=samplemenu")
            web.Get("designer/csslist_designer.aspx?css=default.css&Subcss=ok")
            ' An expired cookie is no longer sent, so the postback carries the page's state but no
            ' login.
            web.Cookies.GetCookies(site)("utmlogin_ok").Expired = True
            web.Post("CSSOutput", ".default:link { color: red; }", "__EVENTTARGET", "cssSave")
            Assert.Equal("/designer/err.aspx", web.Address.AbsolutePath)
        Finally
            ' The mode is application-wide, and other tests expect Access, so it is switched back
            ' even if an assertion fails.
            web.Get("designer/header.aspx?utm_db_conn=OleDbConn")
        End Try
    End Sub

    <Fact>
    Public Sub HeaderShowsModeStatusAndNoMenu()
        web.LogIn()
        web.Get("designer/header.aspx")
        ' Without a switch, the site runs in Access mode with no menu chosen.
        Assert.Contains("<span id=""m_modus"">MS- Access</span> (<span id=""status"">Remote</span>)", web.Page)
        Assert.Contains("<span id=""strDBTab"">No menu selected</span>", web.Page)
    End Sub

    <Fact>
    Public Sub DbModeSwitchResetsTheSessionAndReloadsTheFrames()
        web.LogIn()
        web.Get("designer/default.aspx?utm_noscript=true")
        ' After the noscript visit, the plain frameset leaves out its noscript block.
        Assert.DoesNotContain("<noscript>", web.Get("designer/default.aspx"))
        web.Get("designer/header.aspx?utm_db_conn=SqlConn")
        Assert.Contains("<span id=""m_modus"">SQL Server</span>", web.Page)
        Assert.Contains("content('start_content.aspx');parent.QuickDown();menu('start_menu.aspx');", web.Page)
        ' The switch resets the session, so the block comes back. The last line switches back to
        ' Access.
        Assert.Contains("<noscript>", web.Get("designer/default.aspx"))
        Assert.Contains("<span id=""m_modus"">MS- Access</span>", web.Get("designer/header.aspx?utm_db_conn=OleDbConn"))
    End Sub

    ' Mono's OleDbConnection throws from its finalizer too; the host lives on through it.
    <Fact>
    Public Sub AccessModeDataPagesLeaveTheHostRunning()
        web.LogIn()
        web.Get("designer/header.aspx?utm_db_conn=OleDbConn")
        For i As Integer = 1 To 30
            ' The message can be in the answered page or in the query of the address it was
            ' redirected to, so both are searched.
            Assert.Contains("OleDb+is+not+implemented", web.Get("designer/basics_select.aspx") & web.Address.Query)
        Next
        ' After 30 such requests, the host still serves the frameset.
        Assert.Contains("<iframe name=""header"" src=""header.aspx""", web.Get("designer/default.aspx"))
    End Sub

    <Fact>
    Public Sub HelpAndQuickButtonsLoadTheirFrames()
        web.LogIn()
        ' Help and quick each answer with a script that loads their frames.
        Assert.Contains("content('../help/index.aspx?help=overview');parent.QuickDown();menu('../help/default.aspx');", web.Get("designer/header.aspx?action=help"))
        Assert.Contains("parent.QuickUp('?quick=quick_index');", web.Get("designer/header.aspx?action=quick"))
    End Sub

    <Fact>
    Public Sub LicenceDataShowsBothLicencesTexts()
        web.Get("designer/lic_data.aspx?action=lic")
        ' The days left change from run to run, so they are matched as digits. Neither licence
        ' text needs a login.
        Assert.Matches("FenriTo.DLL licence data:</strong> <br><br>Trial version: \d+ Days left<br><br>Serial number: TEST-4711<br>Name: Test User<br>Organization: Test Org<br>Licensed computer: testmachine<BR>Licensed domain:localhost<BR>Licensed server IP: 127.0.0.1<", web.Page)
        Assert.Matches("CalveTra.DLL licence data:</strong> <br><br>This is a unregistered trial version<br>License expiration: \d+ Days left<br><br>Serialnumber: TEST-4711<br>Organization: Test Org<br>Name: Test User<br>Licensed Computer: testmachine<BR>Licensed Domain:localhost<BR>Licensed Server IP: 127.0.0.1<", web.Page)
    End Sub

    <Fact>
    Public Sub WebConfigEditorShowsTheFileAndSavesAnEdit()
        web.LogIn()
        web.Get("designer/lic_data.aspx?action=config")
        ' The regex drops the line break after the textarea's opening tag, and the text is decoded
        ' to the file's own characters.
        Dim shown As String = Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(web.Page, "<textarea[^>]*>\r?\n?([^<]*)</textarea>").Groups(1).Value)
        Assert.Contains("<add key=""IframeHeight"" value=""480"" />", shown)
        Dim edited As String = shown.Replace("</configuration>", "<!-- edited --></configuration>")
        ' Posted as the editor's save event through __EVENTTARGET.
        web.Post("webconfig", edited, "__EVENTTARGET", "ConfigSave")
        Assert.Contains("<!-- edited --></configuration>", IO.File.ReadAllText(host.Folder & "/web.config"))
        ' shown again by the restarted application (the save's own answer can be cut off by that restart)
        Assert.Contains("&lt;!-- edited --&gt;&lt;/configuration&gt;", web.Get("designer/lic_data.aspx?action=config"))
    End Sub

    <Theory>
    <InlineData("System.IndexOutOfRangeException: x", "Your session has ended.")>
    <InlineData("System.ComponentModel.LicenseException: x", "No valid licence was found for the menu designer.")>
    <InlineData("System.NullReferenceException: x", "An error has occurred.")>
    Public Sub ErrorPageShowsTheMessageForErrmess(ByVal errmess As String, ByVal message As String)
        ' The page chooses its message by the exception type at the start of errmess.
        Assert.Contains(message, web.Get("designer/error.aspx?errmess=" & Uri.EscapeDataString(errmess)))
    End Sub

    <Fact>
    Public Sub RedirectChecksTheLogin()
        ' Without a login, redirect.aspx sends the browser to err.aspx.
        web.Get("designer/redirect.aspx?m_sel=1&box=x")
        Assert.Equal("/designer/err.aspx", web.Address.AbsolutePath)
        web.LogIn()
        Assert.Contains("<img src=""colorsystem/picker_site.gif""", web.Get("designer/redirect.aspx?m_sel=1&box=x"))
    End Sub

    <Fact>
    Public Sub EditorShowsStrCss()
        ' No login is needed, and str_css is shown as the textarea's content.
        Assert.Contains(">.node{color:red}</textarea>", web.Get("designer/editor/editor.aspx?str_css=" & Uri.EscapeDataString(".node{color:red}") & "&box=pick()"))
    End Sub

    <Fact>
    Public Sub NavigationLinksWaitForAMenu()
        web.LogIn()
        ' With no menu chosen, the nine menu links are disabled, while licence data and "Open
        ' menu" stay live.
        web.Get("designer/login_ok.aspx")
        For Each id As String In {"edit_menu", "edit_basics", "copy_menu", "ref_cache", "write_control", "write_java", "show_control", "open_css", "open_image"}
            Assert.Contains("<a id=""nav_" & id & """ class=""aspNetDisabled"">", web.Page)
        Next
        Assert.Contains("<a id=""nav_check_license"" href=""lic_data.aspx?action=lic"" target=""content"">Licence data</a>", web.Page)
        Assert.Contains("<a id=""nav_open_menu"" href=""basics_select.aspx"" target=""content"">Open menu</a>", web.Page)
    End Sub

End Class
