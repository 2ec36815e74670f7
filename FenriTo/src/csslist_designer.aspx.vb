Imports System.IO
Imports System.Resources
Imports System.Web.UI.WebControls

''' <summary>
''' The provider named here is the one LicenseManager.Validate in the constructor consults.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class csslist_designer
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only on the first load and not kept across postbacks. The click handlers read
    ''' Session("strdir") instead.
    ''' </summary>
    Public strdir As String
    Public strf As String

    Public lblCSSOutput1 As System.Web.UI.WebControls.Label
    Public CSSOutput As System.Web.UI.WebControls.TextBox
    Public lblErrMess As System.Web.UI.WebControls.Label
    Public lblErrCopy As System.Web.UI.WebControls.Label
    Public lblErrAdd As System.Web.UI.WebControls.Label
    Public dlPictures As System.Web.UI.WebControls.DataList

    Public Delete_Style As System.Web.UI.WebControls.Button
    Public Second_Style As System.Web.UI.WebControls.Button
    Public Insert_Style As System.Web.UI.WebControls.Button
    Public cssSave As LinkButton
    Public cssRestore As LinkButton

    Public Res As New resource
    Public rs As ResourceSet = Res.rs

    ' License
    Private el As System.ComponentModel.License = Nothing

    Public Sub New()
        MyBase.New()
        ' Validate the license
        el = System.ComponentModel.LicenseManager.Validate(GetType(csslist_designer), Me)
    End Sub

    ' Dispose method
    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not (el Is Nothing) Then
            el.Dispose()
            el = Nothing
        End If
    End Sub

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Response.Redirect with only a URL ends the response, so nothing after it runs when the
        ' login cookie fails the check.
        If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        If Not Page.IsPostBack Then

            ' The folder is the session's base path and menu path joined before "/styles/", so
            ' "/site" and "/menu" give "/site/menu/styles/". It is stored in the session because
            ' every handler builds its paths from it.
            strdir = Session("strpath") + Session("b_path") + "/styles/"
            Dim str As String = strdir
            Session("strdir") = strdir

            Dim al As New ArrayList
            Dim s As String
            ' One row per .css file in the folder. The four links pass the file name under
            ' different keys: style (copy source), css (edit), addstyle and delestyle. Each link
            ' also carries Subcss=ok, so LoadCssFile takes the edited file from that same link.
            For Each f As String In Directory.GetFiles(Server.MapPath(str), "*.css")
                s = "<table width=""100%"" cellspacing=""0"" cellpadding=""0""><tr>"
                s = s & "<td width=""90%""><a href=""csslist_designer.aspx?style=" & _
                Path.GetFileName(f) & "&Subcss=ok"">" & rs.GetString("12-linkinsert") & "</a>&nbsp;&nbsp;&nbsp;" & _
                "<a href=""csslist_designer.aspx?css=" & Path.GetFileName(f) & "&Subcss=ok"">" & rs.GetString("12-linkedit") & "</a>&nbsp;&nbsp;&nbsp;" & _
                "<a href=""csslist_designer.aspx?addstyle=" & Path.GetFileName(f) & "&Subcss=ok"">" & rs.GetString("12-linkadd") & "</a>&nbsp;&nbsp;&nbsp;" & _
                "<a href=""csslist_designer.aspx?delestyle=" & Path.GetFileName(f) & "&Subcss=ok"">" & rs.GetString("12-linkdelete") & "</a></td>" & _
                "<td width=""10%""><strong>" & System.IO.Path.GetFileName(f) & "</strong></td></tr></table>"
                al.Add(s)
            Next

            dlPictures.DataSource = al
            dlPictures.DataBind()

            ' This runs before the Select calls. Its clearing of the style, addstyle and delestyle
            ' entries would otherwise wipe out the mode those calls set from the query.
            LoadCssFile()

            Dim css_f As String = Request.QueryString("style")

            If css_f IsNot Nothing Then
                SelectStyle()
            End If

            If Request.QueryString("addstyle") IsNot Nothing Then
                SelectAddStyle()
            End If

            If Request.QueryString("delestyle") IsNot Nothing Then
                SelectDeleteStyle()
            End If
        End If

        ' Button texts are set on every request, postbacks included, because they are not set
        ' inside the first-load block.
        Delete_Style.Text = rs.GetString("12-delete_style")
        Second_Style.Text = rs.GetString("12-second_style")
        Insert_Style.Text = rs.GetString("12-insert_style")
        cssSave.Text = rs.GetString("12-csssave")
        cssRestore.Text = rs.GetString("12-cssrestore")
    End Sub

    Sub Page_Error(ByVal Source As Object, ByVal e As System.EventArgs)
        Dim ErrMessage As String
        ErrMessage = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        ' Line breaks are flattened so the error text fits one query value for error.aspx.
        Response.Redirect("error.aspx?errmess=" + Server.UrlEncode(ErrMessage))
    End Sub

    Private Function StyleFileName(ByVal name As String) As String
        ' Only a bare file name passes: "blue.css" is returned, while "../x.css", "a/b.css", "."
        ' and ".." throw. Nothing is returned unchanged, so the caller decides what a missing name
        ' does.
        If name IsNot Nothing AndAlso (name <> Path.GetFileName(name) OrElse name = "." OrElse name = "..") Then
            Throw New ArgumentException("Invalid style file name.")
        End If
        Return name
    End Function

    ''' <summary>
    ''' Each of the three Select routines stores its own query value and sets the other two entries
    ''' to "". This leaves one mode (delete, add or copy) active in the session.
    ''' </summary>
    Private Sub SelectDeleteStyle()
        If Request.QueryString("delestyle") IsNot Nothing Then
            Session("delestyle") = Request.QueryString("delestyle")
        End If
        If Session("delestyle") IsNot Nothing Then
            Session("style") = ""
            Session("addstyle") = ""
        End If
    End Sub

    Private Sub SelectAddStyle()
        If Request.QueryString("addstyle") IsNot Nothing Then
            Session("addstyle") = Request.QueryString("addstyle")
        End If
        If Session("addstyle") IsNot Nothing Then
            Session("delestyle") = ""
            Session("style") = ""
        End If
    End Sub

    Private Sub SelectStyle()
        If Request.QueryString("style") IsNot Nothing Then
            Session("style") = Request.QueryString("style")
        End If
        If Session("style") IsNot Nothing Then
            Session("delestyle") = ""
            Session("addstyle") = ""
        End If
    End Sub

    Private Sub LoadCssFile()
        If Request.QueryString("Subcss") IsNot Nothing Then
            ' A link with Subcss but no css key stores Nothing here, which clears the file being
            ' edited.
            Session("cssfile") = Request.QueryString("css")
        End If
        If Session("cssfile") IsNot Nothing Then
            ' The session holds only the file name, which is checked here before it is joined to
            ' the styles folder.
            Dim mysr As StreamReader = File.OpenText(Server.MapPath(Session("strdir") + StyleFileName(CStr(Session("cssfile")))))
            Dim subcss As String = "<strong>" + rs.GetString("12-lblcssoutput1")
            lblCSSOutput1.Text = subcss & ": " & Session("cssfile") & "</strong>"
            ' The whole file goes into the text box, and loading it ends any copy, add or delete
            ' mode.
            CSSOutput.Text = mysr.ReadToEnd()
            mysr.Close()
            Session("style") = ""
            Session("addstyle") = ""
            Session("delestyle") = ""
        End If
    End Sub

    Sub cssSave_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim SW As StreamWriter
        ' CreateText overwrites the file. WriteLine adds a line break at the end on every save.
        SW = File.CreateText(Server.MapPath(Session("strdir") + StyleFileName(CStr(Session("cssfile")))))
        SW.WriteLine(CSSOutput.Text)
        SW.Close()
    End Sub

    Sub cssRestore_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim search As Boolean

        ' A restore needs a copy under orig/. The current file is deleted first because File.Copy
        ' without overwrite fails when the target exists.
        If System.IO.File.Exists(Server.MapPath(Session("strdir") + "orig/" + StyleFileName(CStr(Session("cssfile"))))) Then
            search = True
            File.Delete(Server.MapPath(Session("strdir") + StyleFileName(CStr(Session("cssfile")))))
        End If

        If search = True Then
            Dim pth As String = Server.MapPath(Session("strdir") + "orig/" + StyleFileName(CStr(Session("cssfile"))))
            File.Copy(pth, Server.MapPath(Session("strdir") + StyleFileName(CStr(Session("cssfile")))))
            ' The file is reloaded so the text box shows the restored content.
            LoadCssFile()
        Else
            lblErrMess.Text = rs.GetString("12-lblerrmess")
        End If
    End Sub

    Sub Copy_Style(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        ' The new style's name is required in both modes.
        If Request.Params("copy_style") = "" Then
            lblErrCopy.Text = rs.GetString("12-lblerrcopy")
            Exit Sub
        End If

        Dim line As String
        ' Insert mode starts from style_temp.css, with td_temp.css placed in front when copy_td is
        ' "yes". Each #style# becomes the new name.
        If Request.Params("copy_new") = "insert" Then
            Dim tempStyle As String = Server.MapPath(Session("strdir") + "templates/style_temp.css")
            Dim s_temp As StreamReader = New StreamReader(tempStyle)
            s = s_temp.ReadToEnd()
            s_temp.Close()

            Select Case Request.Params("copy_td")
                Case "yes"
                    Dim repStyle As String = Server.MapPath(Session("strdir") + "templates/td_temp.css")
                    Dim sr As StreamReader = New StreamReader(repStyle)
                    line = sr.ReadToEnd()
                    sr.Close()
                    s = line & vbCrLf & vbCrLf & s
            End Select

            s = Replace(s, "#style#", Request.Params("copy_style"))
        End If

        ' Copy mode uses the session's style file, named without its last four characters:
        ' "blue.css" gives "blue". With copy_style "red", ".blue" becomes ".red" and ".td-blue"
        ' becomes ".td-red". Replace here is case-sensitive.
        If Request.Params("copy_new") = "copy" Then
            Dim oldStyle As String = Server.MapPath(Session("strdir") + StyleFileName(CStr(Session("style"))))
            Dim sr1 As StreamReader = New StreamReader(oldStyle)
            s = sr1.ReadToEnd()
            sr1.Close()
            Dim fl_cssname As String = Left(Session("style"), Len(Session("style")) - 4)
            s = Replace(s, "." + fl_cssname, "." + Request.Params("copy_style"))
            s = Replace(s, LCase(".td-") + fl_cssname, LCase(".td-") + Request.Params("copy_style"))
        End If

        ' The new file is the lower-cased name plus ".css" and an existing one is overwritten.
        ' With any other copy_new value, s stays Nothing and the file is written empty.
        Dim newStyle As String = Server.MapPath(Session("strdir") + StyleFileName(LCase(Request.Params("copy_style"))) + ".css")
        Dim mywriter As New StreamWriter(newStyle, False)
        mywriter.Write(s)
        mywriter.Close()

        If Request.Params("copy_orig") = "yes" Then
            ' The same text is saved under orig/ so cssRestore_Click can bring it back later.
            Dim origStyle As String = Server.MapPath(Session("strdir") + "orig/" + StyleFileName(LCase(Request.Params("copy_style"))) + ".css")
            Dim tr As New StreamWriter(origStyle, False)
            tr.Write(s)
            tr.Close()
        End If

        Session("style") = ""
        Response.Redirect("csslist_designer.aspx")
    End Sub

    Sub Add_Style(ByVal sender As Object, ByVal e As EventArgs)
        Dim line, template As String
        Dim templateReader As StreamReader

        ' A style name is required only when add_name is "style".
        If Request.Params("add_name") = "style" And Request.Params("add_style") = "" Then
            lblErrAdd.Text = rs.GetString("12-lblerradd")
            Exit Sub
        End If

        ' "style" appends style_temp.css after the file's rules. Any other value puts td_temp.css
        ' in front of them.
        Select Case Request.Params("add_name")
            Case "style"
                Dim newStyle As String = Server.MapPath(Session("strdir") + StyleFileName(CStr(Session("addstyle"))))
                Dim sr1 As StreamReader = New StreamReader(newStyle)
                line = sr1.ReadToEnd()
                sr1.Close()
                Dim repStyle As String = Server.MapPath(Session("strdir") + "templates/style_temp.css")
                Dim s_temp As StreamReader = New StreamReader(repStyle)
                template = s_temp.ReadToEnd()
                s_temp.Close()
                line = line & vbCrLf & vbCrLf & template

            Case Else
                Dim newStyle As String = Server.MapPath(Session("strdir") + StyleFileName(CStr(Session("addstyle"))))
                Dim sr1 As StreamReader = New StreamReader(newStyle)
                line = sr1.ReadToEnd()
                sr1.Close()
                Dim repStyle As String = Server.MapPath(Session("strdir") + "templates/td_temp.css")
                templateReader = New StreamReader(repStyle)
                template = templateReader.ReadToEnd()
                templateReader.Close()
                line = template & vbCrLf & vbCrLf & line
        End Select

        ' With addstyle "blue.css" and add_style "Hover", each #style# becomes "blueHover". An
        ' empty add_style gives "blue".
        Dim fl_cssname As String = Left(Session("addstyle"), Len(Session("addstyle")) - 4)
        line = Replace(line, "#style#", fl_cssname + Request.Params("add_style"))

        ' The result is written under the lower-cased session name, replacing the file's content.
        Dim outStyle As String = Server.MapPath(Session("strdir") + StyleFileName(LCase(Session("addstyle"))))
        Dim IS_File As New StreamWriter(outStyle, False)
        IS_File.Write(line)
        IS_File.Close()

        ' add_orig "yes" writes the same text under orig/, which sets the restore point to this
        ' version.
        If Request.Params("add_orig") = "yes" Then
            Dim newStyle1 As String = Server.MapPath(Session("strdir") + "orig/" + StyleFileName(LCase(Session("addstyle"))))
            Dim StreamW_2 As New StreamWriter(newStyle1, False)
            StreamW_2.Write(line)
            StreamW_2.Close()
        End If

        Session("addstyle") = ""
        Response.Redirect("csslist_designer.aspx")
    End Sub

    Sub Del_Style(ByVal sender As Object, ByVal e As EventArgs)

        ' The name is checked before either delete. File.Delete does not raise an error when a
        ' file is absent, so a style with no orig/ copy still deletes.
        Dim s As String = StyleFileName(Request.Params("del_style"))

        File.Delete(Server.MapPath(Session("strdir") + s))
        File.Delete(Server.MapPath(Session("strdir") + "orig/" + s))
        Session("delestyle") = ""
        Session("cssf") = Nothing
        Session("show_css") = Nothing
        Response.Redirect("csslist_designer.aspx")

    End Sub

End Class
