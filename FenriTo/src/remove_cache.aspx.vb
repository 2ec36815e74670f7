Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Resources
Imports System.ComponentModel
Imports System.Text.RegularExpressions

''' <summary>
''' The license provider named in this attribute is the one LicenseManager.Validate uses when the
''' constructor runs.
''' </summary>
<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class remove_cache
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Supplies the OleConn and SqlConn connection strings; which one is used depends on the cached
    ''' utm_db_conn flag.
    ''' </summary>
    Public GlobConn as New connections
    ''' <summary>
    ''' Page_Load sets strdir and GUID_Update reads it; strAConn is set again in LoadPrePath and
    ''' CreateScripts just before each data call.
    ''' </summary>
    Public strdir, strASQL, strAConn as String

    ''' <summary>
    ''' Holds the license obtained in the constructor until Dispose releases it.
    ''' </summary>
    Private _license As License = Nothing


    '==================
    '= Layout section =
    '==================
    #Region " Web Form Designer Generated Code "

#End Region

    Public Sub New()
        ' LicenseManager.Validate throws a LicenseException when no valid license is granted, so
        ' the page is never constructed without one.
        _license = LicenseManager.Validate(GetType(remove_cache), Me)
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' Setting the field to Nothing after disposing keeps a second Dispose call from disposing
        ' the license again.
        If Not _license Is Nothing Then
            _license.Dispose()
            _license = Nothing
        End If
    End Sub


    ''' <summary>
    ''' In the ASP.NET lifecycle, Load runs before postback event handlers, so strdir is always set
    ''' before GUID_Update, RefreshCache or PreImages run.
    ''' </summary>
    Sub Page_Load(Sender As Object, E As EventArgs)
        Dim cookieColl As HttpCookieCollection = Request.Cookies
        ' Response.Redirect with its default arguments ends the response, so nothing below runs
        ' without the login cookie.
        if Not LoginMark.IsValid(cookieColl("utmlogin_ok")) then response.redirect("err.aspx")

        ' This requires the utm_db_conn cache item to exist, because ToString is called on it
        ' directly. Any value other than OleDbConn selects the SQL menu folder.
        If Cache.Item("utm_db_conn").ToString = "OleDbConn" Then
            ' With strpath "/app" and b_path "/site", strdir becomes "/app/site/menus_oledb/".
            strdir = Session("strpath").ToString & Session("b_path").ToString & "/menus_oledb/"
        Else
            strdir = Session("strpath").ToString & Session("b_path").ToString & "/menus_sql/"
        End If


        ' Request(name) searches the query string, form, cookies and server variables in turn. An
        ' action that matches neither Select below leaves both panels hidden.
        Dim action As String = Request("action")

'============================================================================================================
'= Do this block of code if the admin selects 'remove cache' or 'refresh cache' from the left hand nav bar =
'============================================================================================================
        Select Case action

            ' Shows the refresh panel and labels submit1 with the current table's .ascx file name.
            Case "refcache"
                cacheheader.Text = rs.GetString("21-flyer")
                refcache.Visible = True

                'flyer descriptions here
                desc.Controls.Add(LoadControl("../help/quick/q_refresh_cache.ascx"))

                'submit button texts
                submit1.Text = rs.GetString("21-ref") & " GUID in " + Session("table") + ".ascx"

        End Select
'===========================================================================================================

'========================================================
'= Do this block of code if the admin selects 'write scripts'
'========================================================
        Select Case action

            ' Shows the panel whose submit triggers script generation through PreImages.
            Case "writescripts"
                cacheheader.Text = rs.GetString("21-flyer1")
                writescripts.Visible = True

                'flyer descriptions here
                desc.Controls.Add(LoadControl("../help/quick/q_write_scripts.ascx"))

        End Select

'========================================================

        'submit button texts
        submit.Text = rs.GetString("21-submit")

        ' Both button captions are set on every load, whatever the action.
        submit2.Text = rs.GetString("21-submit2")

    End Sub

'=================================================================================================
'= this sub is called when the admin wants to refresh the cache                                  =
'=================================================================================================
    public sub RefreshCache(ByVal sender As Object, ByVal e As EventArgs)
        Dim cookieColl As HttpCookieCollection = Request.Cookies
        ' The login check is repeated here, so the handler cannot bypass it.
        if Not LoginMark.IsValid(cookieColl("utmlogin_ok")) then response.redirect("err.aspx")

        ' Only a postback clears the cache.
        If Page.IsPostBack Then
            ' The keys are built from the table name, so table "main" removes "CalveTramain" and
            ' "CalveTraBasicsmain".
            Cache.Remove("CalveTra" + Session("table"))
            Cache.Remove("CalveTraBasics" + Session("table"))

            refcache.Visible = True
            cacheerr.Visible = True
            Msg.Text = "CalveTra" + Session("table") + ", CalveTraBasics" + Session("table") + " " + rs.GetString("21-msg1")
        End If

    End Sub
'=================================================================================================

'=================================================================================================
'= this sub is called when the admin wants new GUIDs written to the menu file                     =
'=================================================================================================
    Public Sub GUID_Update(ByVal sender As Object, ByVal e As EventArgs)
        ' The menu file is the lowercased table name in strdir. For example, "Main" with strdir
        ' "/app/site/menus_sql/" maps "/app/site/menus_sql/main.ascx".
        Dim path As String = Server.MapPath(strdir & LCase(Session("table")) & ".ascx")

        Dim text As String
        Dim updated As Boolean

        ' Any failure in reading, matching or writing lands in the Catch, which shows the 21-msg4
        ' text instead of the exception.
        Try
            'Read the file as one string.
            Dim myFile As StreamReader = New StreamReader(path)
            text = myFile.ReadToEnd()
            myFile.Close()

            Dim ID As Guid
            ID = Guid.NewGuid()
            ' The new marker ends with a double quote, so each replacement restores the closing
            ' quote that the match consumed.
            Dim NewID As String = ".MELDENOR-GUID-" & ID.ToString() & """"
            Dim re As Regex
            ' A match runs from the marker to the next space, tab or newline, so it can include
            ' the closing quote and any trailing characters such as a semicolon.
            re = New Regex("\.MELDENOR-GUID-[^ \t\n]*")
            Dim m As Match
            Dim ms As MatchCollection = re.Matches(text)
            ' Every marker receives the same new GUID. Replace acts on the whole text, so later
            ' matches identical to an earlier one find nothing left to replace.
            For Each m In ms
                ' A semicolon in the match is kept once and anything else after the quote is
                ' dropped. For example, .MELDENOR-GUID-old";x becomes .MELDENOR-GUID-new";.
                If InStr(m.Value, ";") > 0 Then
                    text = Replace(text, m.Value, NewID & ";")
                Else
                    text = Replace(text, m.Value, NewID)
                End If
                ' updated starts as False, so it is True only if at least one marker was found.
                updated = True
            Next

            'rewrite text to file
            Dim newpath As String = Server.MapPath(strdir & LCase(Session("table")) & ".ascx")
            Dim rewrite As StreamWriter
            ' Passing False overwrites the file, and it is rewritten even when no marker matched.
            rewrite = New StreamWriter(newpath, False)
            rewrite.Write(text)
            rewrite.Close()

            cacheerr.Visible = True
            refcache.Visible = True

            ' The message shows the new GUID only when a replacement happened; otherwise it shows
            ' the 21-msg3 text.
            if updated then
                Msg.Text = Session("table") + ".ascx " & rs.GetString("21-msg2_1") & ":<br>""" + NewID + "<br><br>" & rs.GetString("21-msg2_2") & " " + Session("table") + ".ascx & " & rs.GetString("21-msg2_3")
            Else
                Msg.Text = Session("table") + ".ascx " & rs.GetString("21-msg3")
            End If
        Catch e2 As Exception
            cacheerr.Visible = True
            refcache.Visible = True
            Msg.Text = Session("table") + ".ascx " & rs.GetString("21-msg4")
        End Try
    End Sub
'=================================================================================================

'=================================================================================================
  '= catch execption  =
  '=====================
  Sub Page_Error(source as Object, E as EventArgs)
    ' Newlines are flattened and the text is URL-encoded so the whole error fits in one
    ' query-string value.
    Dim error1 As String = Replace(Server.GetLastError().ToString(), Environment.NewLine, " ")
    Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(error1))
  End Sub
'=================================================================================================

'=================================================================================================
'= Create the menu's default.js and dhtml.js scripts                                              =
'=================================================================================================

    Sub PreImages(sender as Object, e as EventArgs)
        ' The chain is PreImages, then LoadPrePath, then CreateScripts, because CreateScripts
        ' reads the pre_path session value that LoadPrePath stores.
        LoadPrePath()
    End Sub

    Private Sub LoadPrePath()
        'get the pre select path and write it to image paths.
        Dim AllJoin As String = "SELECT * FROM basics where b_menu ='" & Replace(CStr(Session("table")), "'", "''") & "'"
        Dim allbasics As Object
        Dim reader As Object
            ' The data classes are late-bound through Object, so GetData and GetImages resolve at
            ' run time on whichever class is chosen here.
            If Cache.Item("utm_db_conn").ToString = "OleDbConn" Then
                allbasics = New AdminOleDb()
                strAConn = GlobConn.OleConn
            Else
                allbasics = New AdminSql()
                strAConn = GlobConn.SqlConn
            End If
        reader = allbasics.GetData(strAConn, AllJoin)
        Try
            reader.Read()
            allbasics = Nothing
            ' Only the first row's b_path is used, and it becomes the base path for the image
            ' folder.
            Session("pre_path") = reader("b_path")
        Finally
            ' Finally closes the reader even if reading b_path throws.
            reader.Close()
        End Try
        reader = Nothing
        ' This must run after pre_path is stored above.
        CreateScripts()
    End Sub

    Private Sub CreateScripts()
        Dim images As Object
        Dim path As String
        Dim strdir1 As String = Session("pre_path")

        ' The check avoids doubling the slash, so both "/img" and "/img/" yield "/img/m_i/".
        If Right(strdir1, 1) <> "/" Then
            path = strdir1 & "/m_i/"
        Else
            path = strdir1 & "m_i/"
        End If
        Dim line As String = ""
        Select Case Cache.Item("utm_db_conn").ToString
            Case "OleDbConn"
                images = New AdminOleDb()
                strAConn = GlobConn.OleConn
            Case Else
                images = New AdminSql()
                strAConn = GlobConn.SqlConn
        End Select

        ' The returned text is substituted for the #PRELOAD# placeholder in both templates.
        line = images.GetImages(strAConn, Session("table"))

        Try
            ' The scripts are written in order, so a failure in the default script leaves the
            ' dhtml script unwritten. The exception text is then shown in Msg.
            WriteDefaultScript(path, Session("table"), line)
            WriteDhtmlScript(path, Session("table"), line)
            writescripts.Visible = True
            cacheerr.Visible = True

            Msg.Text = Session("table") & "_default.js & " & Session("table") & "_dhtml.js " & rs.GetString("21-msg5")
        Catch ex As Exception
            writescripts.Visible = True
            cacheerr.Visible = True
            Msg.Text = ex.ToString()
        End Try
    End Sub
'=================================================================================================

'=================================================================================================
'= Create a default.js file                                                                      =
'=================================================================================================
    Private Sub WriteDefaultScript (path As String, menu As String, preload As String)
        ' The template path is resolved relative to this page, while the output goes to the
        ' sibling scripts folder.
        Dim strdir1 As String = Server.MapPath("templates/default.js")
        Dim myFile1 As String = strdir1
        '================================
        '= Create a default.js template =
        '================================
        Dim myReader1 As StreamReader = New StreamReader(myFile1)
        Dim allLines1 As String
        allLines1 = myReader1.ReadToEnd()
        myReader1.Close()

        ' The menu name and the path are lowercased, but the preload text is inserted as returned.
        allLines1 = Replace(allLines1, "#MENU#", LCase(menu))

        allLines1 = Replace(allLines1, "#PATH#", LCase(path))

        allLines1 = Replace(allLines1, "#PRELOAD#", preload)

        '================================

        '= Write edited file to new file =
        '================================
        Dim Dir1 As String = Server.MapPath("../scripts/" & LCase(Session("table")) & "_default.js")
        Dim rewrite1 As StreamWriter
        ' False overwrites any existing table_default.js.
        rewrite1 = New StreamWriter(Dir1, False)
        rewrite1.Write(allLines1)
        rewrite1.Close()
        '=================================

    End Sub
'=================================================================================================


'=================================================================================================
'= Create a dhtml.js file                                                                        =
'=================================================================================================
    Private Sub WriteDhtmlScript (path As String, menu As String, preload As String)
        ' This works like WriteDefaultScript, but with the dhtml.js template and output file.
        Dim strdir1 As String = Server.MapPath("templates/dhtml.js")
        Dim myFile1 As String = strdir1
        '================================
        '= Create a dhtml.js template =
        '================================
        Dim myReader1 As StreamReader = New StreamReader(myFile1)
        Dim allLines1 As String
        allLines1 = myReader1.ReadToEnd()
        myReader1.Close()

        allLines1 = Replace(allLines1, "#MENU#", LCase(menu))
        allLines1 = Replace(allLines1, "#PATH#", LCase(path))
        allLines1 = Replace(allLines1, "#PRELOAD#", preload)

        '================================

        '= Write edited file to new file =
        '================================
        Dim Dir1 As String = Server.MapPath("../scripts/" & LCase(Session("table")) & "_dhtml.js")
        Dim rewrite1 As StreamWriter
        ' False overwrites any existing table_dhtml.js.
        rewrite1 = New StreamWriter(Dir1, False)
        rewrite1.Write(allLines1)
        rewrite1.Close()
        '=================================

    End Sub
'=================================================================================================

End Class
