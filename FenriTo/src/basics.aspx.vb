Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.IO
Imports System.Data
Imports CalveTra
Imports System.Web.UI
Imports Xheo.Licensing
Imports System.ComponentModel
''' <summary>
''' Settings page that loads one row of the basics table into public fields for the markup to show,
''' and writes the posted form back to that row. Constructing it validates a license through the
''' provider named in the attribute.
''' </summary>
<LicenseProviderAttribute(GetType(ExtendedLicenseProvider))> Public Class basics
Inherits System.Web.UI.Page
    Public Message As System.Web.UI.WebControls.Label
    Public Update1 As System.Web.UI.WebControls.Button
    Public Update As System.Web.UI.WebControls.Button
    Public GlobConn As New connections()
    ''' <summary>
    ''' Late-bound reader returned by GetData. BasicsTable leaves it on the row's first record, and
    ''' Basics_Update reads it again before reloading, so it still holds the values from before the
    ''' save.
    ''' </summary>
    Public UR As Object
    Public strAConn As String
    Public strASQL As String
    ''' <summary>
    ''' Parts of the stored b_tablewidth after BasicsTable splits off its markers: the bare width,
    ''' the width with only the break marker left, the break marker ("yyy" if none) and the align
    ''' marker ("xx" if none).
    ''' </summary>
    Public str_b_tablewidth, r_tbwidth, r_break, r_align As String
    Public str_b_link As String
    Public str_b_querystring As String
    Public str_b_contentframe, str_p2i As String
    Public str_reverse As Boolean
    Public picker As String = "colorsystem/picker_site.gif"
    ''' <summary>
    ''' Menu flags taken from the last five characters of b_querystring, in the order slide, align,
    ''' shadow, mouse, cells.
    ''' </summary>
    Public d_slide, d_align, d_shadow, d_mouse, d_cells As Boolean
    Public Res As New resource()
    Public rs As System.Resources.ResourceSet = Res.rs
    Private fl As System.ComponentModel.License = Nothing
    Public Sub New()
        ' LicenseManager.Validate throws when no valid license is granted, so the page cannot be
        ' created without one.
        fl = LicenseManager.Validate(GetType(basics), Me)
    End Sub
    Public Shadows Sub Dispose()
        MyBase.Dispose()
        If Not fl Is Nothing Then
            fl.Dispose()
            fl = Nothing
        End If
    End Sub
    Public Sub Page_Load(ByVal Sender As Object, ByVal e As EventArgs)
        ' Response.Redirect ends the response by default, so nothing below runs without the login
        ' cookie passing LoginMark.IsValid.
        If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        Update1.Text = rs.GetString("3-update1")
        Update.Text = rs.GetString("3-update")
        ' Cleared on each load, so a validation message shown by Basics_Update lasts only for the
        ' request that set it.
        Message.Text = Nothing
        ' Runs on every load, postbacks included, before the Update click handler. So on a save,
        ' UR and Session("p") still hold the pre-save values that Basics_Update compares against.
        BasicsTable()
    End Sub
    Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim strErrorType As String
        ' Newlines become spaces so the whole exception text travels as one query-string value.
        strErrorType = Replace(Server.GetLastError().ToString(), Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(strErrorType))
    End Sub
    ' The view reads UR while it is drawn: its reader (and connection) is closed when the page unloads.
    Sub Page_Unload(ByVal Source As Object, ByVal E As EventArgs)
        If Not UR Is Nothing Then UR.Close()
    End Sub
    Private Sub BasicsTable()
        ' Val turns the session value into a number: "12x" gives 12, and a non-numeric value gives
        ' 0.
        strASQL = "SELECT * FROM basics where b_id=" & Val(CStr(Session("basics")))
        Dim bas As Object
        Dim mycache As System.Web.Caching.Cache = Cache
        ' The cached "utm_db_conn" value picks the OleDb or the SQL admin class and its matching
        ' connection string. Both are used late-bound through the same method names.
        If mycache.Item("utm_db_conn").ToString = "OleDbConn" Then
            bas = New AdminOleDb()
            strAConn = GlobConn.OleConn
        Else
            bas = New AdminSql()
            strAConn = GlobConn.SqlConn
        End If
        ' BasicsTable runs twice on a save (load and after the update), so the earlier reader is
        ' closed before a new one is opened.
        If Not UR Is Nothing Then UR.Close()
        UR = bas.GetData(strAConn, strASQL)
        UR.Read()
        bas = Nothing
        ' Kept in session so Basics_Update can tell whether the CSS file or the path changed.
        Session("b_cssfile") = UR("b_cssfile")
        Session("p") = UR("b_path")
        ' Stored form is width, then break marker, then align marker, then "#re", as Basics_Update
        ' concatenates them. They are peeled from the end in reverse order. For "600#bm#c#re":
        ' reverse True, align "#c", break "#bm", width "600".
        If Right(UR("b_tablewidth").ToString, 3) = "#re" Then
            str_b_tablewidth = Left(UR("b_tablewidth").ToString, Len(UR("b_tablewidth")) - 3)
            r_tbwidth = Left(UR("b_tablewidth").ToString, Len(UR("b_tablewidth")) - 3)
            str_reverse = True
        Else
            str_b_tablewidth = UR("b_tablewidth").ToString
            r_tbwidth = UR("b_tablewidth").ToString
            str_reverse = False
        End If

        If Right(r_tbwidth.ToString, 2) = "#c" Then
            str_b_tablewidth = Left(r_tbwidth.ToString, Len(r_tbwidth) - 2)
            r_tbwidth = Left(r_tbwidth.ToString, Len(r_tbwidth) - 2)
            r_align = "#c"
        ElseIf Right(r_tbwidth.ToString, 2) = "#r" Then
            str_b_tablewidth = Left(r_tbwidth.ToString, Len(r_tbwidth) - 2)
            r_tbwidth = Left(r_tbwidth.ToString, Len(r_tbwidth) - 2)
            r_align = "#r"
        Else
            str_b_tablewidth = r_tbwidth.ToString
            r_align = "xx"
        End If

        'Try breaktable stuff
        If Right(r_tbwidth.ToString, 3) = "#bm" Then
            str_b_tablewidth = Left(r_tbwidth.ToString, Len(r_tbwidth) - 3)
            r_break = "#bm"
        ElseIf Right(r_tbwidth.ToString, 3) = "#bt" Then
            str_b_tablewidth = Left(r_tbwidth.ToString, Len(r_tbwidth) - 3)
            r_break = "#bt"
        Else
            str_b_tablewidth = r_tbwidth.ToString
            r_break = "yyy"
        End If

        ' The content frame's "page to iframe" flag is shown as its box, not in the frame's name.
        str_b_contentframe = Replace(UR("b_contentframe") & "", "#p2i", "")
        ' InStr is 1-based, so a result of 1 or more means "#p2i" occurs somewhere in the stored
        ' value.
        str_p2i = IIf(InStr(UR("b_contentframe") & "", "#p2i") >= 1, "#p2i", "")

        ' Defaults for a null b_querystring; the null branch below sets them again but leaves
        ' d_cells at this value.
        str_b_link = ""
        str_b_querystring = ""
        d_slide = False
        d_align = False
        d_shadow = False
        d_mouse = False
        d_cells = False
        If IsDBNull(UR("b_querystring")) Then
            str_b_querystring = ""
            str_b_link = ""
            d_slide = False
            d_align = False
            d_shadow = False
            d_mouse = False
        Else
            Dim query As String
            query = UR("b_querystring").ToString
            Dim ext As String
            ' The last five characters are the flag digits written by Basics_Update. Left then
            ' throws on a value shorter than five characters, and Page_Error handles that.
            ext = Right(UR("b_querystring"), 5)
            query = Left(query, Len(query) - 5)

            ' Right(ext, n).StartsWith picks the digit at position 6-n. For "page.aspx#link10110":
            ' slide on, align off, shadow on, mouse on, cells off. The query becomes "page.aspx"
            ' with link "#link".
            If Right(ext, 5).StartsWith("0") Then
                d_slide = False
            Else
                d_slide = True
            End If
            If Right(ext, 4).StartsWith("0") Then
                d_align = False
            Else
                d_align = True
            End If
            If Right(ext, 3).StartsWith("0") Then
                d_shadow = False
            Else
                d_shadow = True
            End If
            If Right(ext, 2).StartsWith("0") Then
                d_mouse = False
            Else
                d_mouse = True
            End If
            If Right(ext, 1).StartsWith("0") Then
                d_cells = False
            Else
                d_cells = True
            End If

            If Right(query, 5) = "#link" Then
                str_b_link = "#link"
                str_b_querystring = Left(query, Len(query) - 5)
            Else
                str_b_querystring = query
            End If
        End If
    End Sub
    ''' <summary>
    ''' Registers a script that calls the client-side menu function, and header too when WithHeader
    ''' is set. The menu query is the session value stored under the table name plus "_cs", with
    ''' that key name inside it renamed to "c_s".
    ''' </summary>
    Private Sub Reload_Frames(ByVal ScriptKey As String, ByVal WithHeader As Boolean)
        Dim strScript As String
        strScript = "<script language=javascript>"
        If WithHeader = True Then
            strScript = strScript & "header('header.aspx');"
            strScript = strScript & "menu('menu.aspx?" & Replace(Session(Session("table") & "_cs"), Session("table") & "_cs", "c_s") & "');"
        Else
            strScript = strScript & "menu('menu.aspx?" & Replace(Session(Session("table") & "_cs"), Session("table") & "_cs", "c_s") & "');"
        End If
        strScript = strScript & "</script>"
        ' The key makes the block register at most once per request.
        If Not IsClientScriptBlockRegistered(ScriptKey) Then
            RegisterClientScriptBlock(ScriptKey, strScript)
        End If
    End Sub
    Sub Basics_Update(ByVal Sender As Object, ByVal E As EventArgs)
        ' The handler only acts on postbacks.
        If Me.Page.IsPostBack Then
            'Write to the table
            Dim dhtml As String
            If CBool(Request.Params("b_ie_dhtmlmenu")) Then
                If Request.Params("dhtml_slide") = "1" Then
                    ' Flags are built only when the DHTML menu is enabled and slide is "1"; any
                    ' other case stores "00000". A missing checkbox parameter becomes "0", and the
                    ' digit order must match what BasicsTable parses.
                    dhtml = IIf(Not Request.Params("dhtml_slide") Is Nothing, Request.Params("dhtml_slide"), "0") & IIf(Not Request.Params("dhtml_align") Is Nothing, Request.Params("dhtml_align"), "0") & IIf(Not Request.Params("dhtml_shadow") Is Nothing, Request.Params("dhtml_shadow"), "0") & IIf(Not Request.Params("dhtml_mouse") Is Nothing, Request.Params("dhtml_mouse"), "0") & IIf(Not Request.Params("dhtml_cells") Is Nothing, Request.Params("dhtml_cells"), "0")
                Else
                    dhtml = "00000"
                End If
            Else
                dhtml = "00000"
            End If
            Dim savemeup As Object
            Dim mycache As System.Web.Caching.Cache = Cache
            If mycache.Item("utm_db_conn").ToString = "OleDbConn" Then
                savemeup = New AdminOleDb()
                strAConn = GlobConn.OleConn
            Else
                savemeup = New AdminSql()
                strAConn = GlobConn.SqlConn
            End If
            ' CInt throws on a missing or non-numeric id, which Page_Error turns into a redirect.
            Dim b_id As Integer = CInt(Request.Params("b_id"))
            Dim b_path As String = Request.Params("b_path")
            Dim b_tablebgcolor As String = Request.Params("b_tablebgcolor")
            Dim b_altcellbg As String = Request.Params("b_altcellbg")
            ' Concatenated as width, break, extra, reverse, the same order BasicsTable strips them
            ' in.
            Dim b_tablewidth As String = Request.Params("b_tablewidth") & IIf(Not Request.Params("break") Is Nothing, Request.Params("break"), "") & IIf(Not Request.Params("extra") Is Nothing, Request.Params("extra"), "") & IIf(Not Request.Params("reverse") Is Nothing, Request.Params("reverse"), "")
            Dim b_cellspacing As String = Request.Params("b_cellspacing")
            Dim b_cellpadding As String = Request.Params("b_cellpadding")
            Dim b_rowheight As String = Request.Params("b_rowheight")
            Dim b_treespace As String = Request.Params("b_treespace")
            Dim b_showimages As Boolean = CBool(Request.Params("b_showimages"))
            Dim b_imagewidth As String = Request.Params("b_imagewidth")
            Dim b_imageheight As String = Request.Params("b_imageheight")
            Dim b_plusminus As Boolean = CBool(Request.Params("b_plusminus"))
            Dim b_automenu As Boolean = CBool(Request.Params("b_automenu"))
            Dim b_autoexpand As Boolean = CBool(Request.Params("b_autoexpand"))
            ' Query string, then the optional "#link", then the five flag digits, the layout
            ' BasicsTable splits apart.
            Dim b_querystring As String = Request.Params("b_querystring") & IIf(Not Request.Params("b_link") Is Nothing, Request.Params("b_link"), "") & dhtml
            Dim b_frameset As Boolean = CBool(Request.Params("b_frameset"))
            Dim b_contentframe As String = Request.Params("b_contentframe") & IIf(Not Request.Params("p2i") Is Nothing, Request.Params("p2i"), "")
            Dim b_ie_dhtmlmenu As Boolean = CBool(Request.Params("b_ie_dhtmlmenu"))
            Dim b_allnodesvisible As Boolean = CBool(Request.Params("b_allnodesvisible"))
            Dim b_reserve As Boolean = CBool(Request.Params("b_reserve"))
            Dim b_anchor As String = Request.Params("b_anchor")
            Dim b_cssfile As String = Request.Params("b_cssfile")
            ' A frameset with no content frame is rejected before anything is written.
            If b_frameset AndAlso b_contentframe = "" Then
                Message.Text = rs.GetString("3-mess1")
                Exit Sub
            End If
            Dim imgpath As String
            Dim path As String = b_path
            ' Ensures one slash before "m_i/": both "/menu" and "/menu/" give "/menu/m_i/".
            If Right(path, 1) = "/" Then
                imgpath = path & "m_i/"
            Else
                imgpath = path & "/m_i/"
            End If
            ' Session("p") holds the path read on this request's load. The two menu script files
            ' are regenerated only when the path changes, with the image list from GetImages as
            ' their preload text.
            If Session("p") <> b_path Then
                Dim images As String
                images = ""
                Dim imgsup As Object
                If Cache("utm_db_conn").ToString = "OleDbConn" Then
                    imgsup = New AdminOleDb()
                    strAConn = GlobConn.OleConn
                Else
                    imgsup = New AdminSql()
                    strAConn = GlobConn.SqlConn
                End If
                images = imgsup.GetImages(strAConn, Session("table"))
                processRequestDHTML(imgpath, Session("table"), images)
                processRequest(imgpath, Session("table"), images)
            End If
            ' strAConn may have been reassigned in the image block, but from the same cached
            ' choice, so it matches savemeup's type.
            savemeup.UpdateBasics(strAConn, b_id, b_path, b_tablebgcolor, b_altcellbg, b_tablewidth, b_cellspacing, b_cellpadding, b_rowheight, b_treespace, b_showimages, b_imagewidth, b_imageheight, b_plusminus, b_automenu, b_autoexpand, b_querystring, b_frameset, b_contentframe, b_ie_dhtmlmenu, b_allnodesvisible, b_reserve, b_anchor, b_cssfile)
            savemeup = Nothing
            ' UR still holds the pre-save row here. When the DHTML setting changed, m_size.aspx is
            ' fetched over HTTP for the table, and its length over 1000 becomes the size: 25340
            ' characters gives "25.34 kb".
            If UR("b_ie_dhtmlmenu") <> Request.Params("b_ie_dhtmlmenu") Then
                Dim url As String = Replace(Request.Url.AbsoluteUri, "basics.aspx", "m_size.aspx") & "?table=" & Server.UrlEncode(Session("table"))
                Dim wreq As System.Net.WebRequest = System.Net.WebRequest.Create(url)
                Dim wresp As System.Net.WebResponse = wreq.GetResponse()
                Dim sr As New StreamReader(wresp.GetResponseStream())
                Dim html As String = sr.ReadToEnd()
                sr.Close()
                sr = Nothing
                Dim kbsize As Double = html.Length / 1000
                Session("size") = kbsize.ToString() & " kb"
            End If
            ' Compared without regard to case against the name loaded from the database.
            If LCase(Session("b_cssfile")) <> LCase(Request("b_cssfile")) Then
                Dim cssup As Object
                If Cache("utm_db_conn").ToString = "OleDbConn" Then
                    cssup = New AdminOleDb()
                    strAConn = GlobConn.OleConn
                Else
                    cssup = New AdminSql()
                    strAConn = GlobConn.SqlConn
                End If
                Dim cssdefault As String = "m_css"
                Dim cssname As String
                If Request.Params("b_cssfile") = Nothing Then
                    cssname = ""
                Else
                    ' Drops the last four characters, so "blue.css" gives "blue"; an absent value
                    ' gives "".
                    cssname = Left(Request.Params("b_cssfile"), Len(Request.Params("b_cssfile")) - 4)
                End If
                cssup.ColAll(Session("table"), strAConn, cssname, cssdefault)
                cssup = Nothing
            End If
            ' Reloads the row so the form shows the saved values; the old reader is closed inside.
            BasicsTable()
            Call Reload_Frames("menu_update_total", True)
        End If
    End Sub
    ''' <summary>
    ''' Reads templates/default.js and replaces every #MENU#, #PATH# and #PRELOAD# with the
    ''' lower-cased table, the lower-cased image path and the image list. It then overwrites
    ''' scripts/&lt;table&gt;_default.js, whose file name comes from Session("table").
    ''' </summary>
    Private Sub processRequest(ByVal e As String, ByVal tbl As String, ByVal r_tbnm As String)
        Dim f As String
        f = Server.MapPath("templates/default.js")
        Dim sr As StreamReader
        Dim sw As StreamWriter
        Dim textarray As String
        sr = New StreamReader(f)
        textarray = sr.ReadToEnd()
        sr.Close()
        textarray = Replace(textarray, "#MENU#", LCase(tbl))
        textarray = Replace(textarray, "#PATH#", LCase(e))
        textarray = Replace(textarray, "#PRELOAD#", r_tbnm)
        Dim filepath As String = Server.MapPath("../scripts/" & LCase(Session("table")) & "_default.js")
        sw = New StreamWriter(filepath, False)
        sw.Write(textarray)
        sw.Close()
    End Sub
    ''' <summary>
    ''' Same substitution as processRequest, but from templates/dhtml.js into
    ''' scripts/&lt;table&gt;_dhtml.js; Basics_Update calls it first.
    ''' </summary>
    Private Sub processRequestDHTML(ByVal e As String, ByVal tbl As String, ByVal r_tbnm As String)
        Dim filepathS As String
        filepathS = Server.MapPath("templates/dhtml.js")
        Dim sr As StreamReader
        Dim sw As StreamWriter
        Dim textarray As String
        sr = New StreamReader(filepathS)
        textarray = sr.ReadToEnd()
        sr.Close()
        textarray = Replace(textarray, "#MENU#", LCase(tbl))
        textarray = Replace(textarray, "#PATH#", LCase(e))
        textarray = Replace(textarray, "#PRELOAD#", r_tbnm)
        Dim filepath As String = Server.MapPath("../scripts/" & LCase(Session("table")) & "_dhtml.js")
        sw = New StreamWriter(filepath, False)
        sw.Write(textarray)
        sw.Close()
    End Sub

End Class
