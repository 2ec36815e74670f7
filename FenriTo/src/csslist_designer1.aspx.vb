Imports System.IO
Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' The extended license provider named here is what LicenseManager.Validate uses in the constructor
''' to check this page.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class csslist_designer1
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only on the first, non-postback load; on postbacks it stays empty, so the click handlers
    ''' map paths through Session("strdir") instead.
    ''' </summary>
    Public strdir As String
    Public strf As String
    Public lblCSSOutput1 As System.Web.UI.WebControls.Label
    Public CSSOutput As TextBox
    Public lblErrMess As Label
    Public lblErrCopy As Label
    Public lblErrAdd As Label
    Public dlPictures As DataList
    Public Delete_Style As Button
    Public Second_Style As Button
    Public Insert_Style As Button
    Public cssSave As LinkButton
    Public cssRestore As LinkButton
    Public Res As resource = New resource()
    ''' <summary>
    ''' Every link, label and button text on the page is looked up by key in this resource set.
    ''' </summary>
    Public rs As System.Resources.ResourceSet = Res.rs

    ''' <summary>
    ''' Releases the license obtained in New after the base disposal; setting Ei to Nothing makes a
    ''' second call skip it.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If (Not (Ei) Is Nothing) Then
            Ei.Dispose()
            Ei = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Holds the license returned by Validate so that Dispose can release it.
    ''' </summary>
    Dim Ei As System.ComponentModel.License = Nothing

    Public Sub New()
        MyBase.New()

        ' The Validate method is associated with a license key in the license.licx
        ' file, and will cause a LicenseException to be thrown if a valid license
        ' key does not exist at runtime.
        Ei = System.ComponentModel.LicenseManager.Validate(GetType(csslist_designer1), Me)

    End Sub

    ''' <summary>
    ''' Rejects requests without a valid login cookie. On the first load it lists the styles folder,
    ''' loads the chosen file into the textarea and records which of the insert, add or delete modes
    ''' the query asked for. The button texts are set again on every request.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        Dim cookie As HttpCookie = Request.Cookies("utmlogin_ok")
        If Not LoginMark.IsValid(cookie) Then
            Response.Redirect("err.aspx")
        End If
        If Page.IsPostBack = False Then

            ' The folder is app-relative. With Session("strpath") "/site" and b_path "/menus" it
            ' becomes "/site/menus/styles/"; db_schema sets both keys.
            strdir = Session("strpath") + Session("b_path") + "/styles/"
            Dim strdir1 As String = strdir
            ' Kept in the session because the click handlers run on postbacks, where strdir is
            ' never set.
            Session("strdir") = strdir

            Dim filenames As String()
            Dim dirlist As New ArrayList()
            ' GetFiles returns full physical paths. Only the file name part goes into the links.
            filenames = Directory.GetFiles(Server.MapPath(strdir1), "*.css")
            Dim i As Integer
            Dim strnames As String
            Dim filestring As String
            For i = 0 To filenames.Length - 1
                filestring = filenames(i)
                strnames = "<table width=""100%"" cellspacing=""0"" cellpadding=""0""><tr>"
                ' Each file gets four links that carry its name under a different query key, all
                ' with Subcss=ok. For "blue.css" the edit link is "?css=blue.css&Subcss=ok". The
                ' key decides which of the methods below runs.
                strnames = strnames + "<td width=""90%""><a href=""csslist_designer.aspx?style=" + Path.GetFileName(filestring) + "&Subcss=ok"">" _
                  + rs.GetString("12-linkinsert") _
                  + "</a>&nbsp;&nbsp;&nbsp;<a href=""csslist_designer.aspx?css=" + Path.GetFileName(filestring) + "&Subcss=ok"">" _
                  + rs.GetString("12-linkedit") _
                  + "</a>&nbsp;&nbsp;&nbsp;<a href=""csslist_designer.aspx?addstyle=" + Path.GetFileName(filestring) + "&Subcss=ok"">" _
                  + rs.GetString("12-linkadd") _
                  + "</a>&nbsp;&nbsp;&nbsp;<a href=""csslist_designer.aspx?delestyle=" + Path.GetFileName(filestring) + "&Subcss=ok"">" _
                  + rs.GetString("12-linkdelete") _
                  + "</a></td><td width=""10%""><strong>" + Path.GetFileName(filestring) _
                  + "</strong></td></tr></table>"
                dirlist.Add(strnames)
            Next

            ' insert all contents of files in a table 'dirlist' and then update the DataList
            dlPictures.DataSource = dirlist
            dlPictures.DataBind()
            ' This call always runs first. For a style, addstyle or delestyle link, the query has
            ' Subcss but no css, so Session("cssfile") becomes Nothing and nothing is loaded. The
            ' following call then sets its own key and blanks the other two.
            edit_csssubcss()
            If Not Request.QueryString("style") Is Nothing Then
                edit_css()
            End If
            If Not Request.QueryString("addstyle") Is Nothing Then
                edit_style()
            End If
            If Not Request.QueryString("delestyle") Is Nothing Then
                select_delstyle()
            End If
        End If


        ' Runs on postbacks too, so the texts are present on every request after the login check.
        Delete_Style.Text = rs.GetString("12-delete_style")
        Second_Style.Text = rs.GetString("12-second_style")
        Insert_Style.Text = rs.GetString("12-insert_style")
        cssSave.Text = rs.GetString("12-csssave")
        cssRestore.Text = rs.GetString("12-cssrestore")

    End Sub

    Public Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        ' Newlines are replaced by spaces so the whole error fits in one URL-encoded query value.
        Dim strerror As String = Replace(Server.GetLastError.ToString(), Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" + Server.UrlEncode(strerror))
    End Sub

    ' take the style to delete from the given parameter
    Private Sub select_delstyle()

        Dim params As NameValueCollection
        params = Request.QueryString

        If Not (params("delestyle")) Is Nothing Then
            Session("delestyle") = Request.QueryString("delestyle")
        End If
        ' The other two keys are set to "" rather than Nothing, and an Is Nothing check still
        ' treats "" as set. Session("delestyle") keeps its value across requests until Del_Style
        ' blanks it.
        If Not Session("delestyle") Is Nothing Then
            Session("style") = ""
            Session("addstyle") = ""
        End If

    End Sub

    ''' <summary>
    ''' Records the file from an addstyle link as the add target and blanks the delete and insert
    ''' targets.
    ''' </summary>
    Private Sub edit_style()

        If Not Request.QueryString("addstyle") Is Nothing Then
            ' take the style from the given parameter
            Session("addstyle") = Request.QueryString("addstyle")
        End If
        If Not Session("addstyle") Is Nothing Then
            Session("delestyle") = ""
            Session("style") = ""
        End If
    End Sub

    Private Sub edit_css()

        If Not Request.QueryString("style") Is Nothing Then
            ' take the style from the given parameter
            Session("style") = Path.GetFileName(Request.QueryString("style"))
        End If
        If Not Session("style") Is Nothing Then
            Session("delestyle") = ""
            Session("addstyle") = ""
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected CSS file into the textarea. With Subcss in the query, the file comes from
    ''' the css parameter. Without Subcss, the file name already in the session is reloaded.
    ''' </summary>
    Private Sub edit_csssubcss()

        If Not Request.QueryString("Subcss") Is Nothing Then
            Session("cssfile") = Path.GetFileName(Request.QueryString("css"))
        End If
        If Not Session("cssfile") Is Nothing Then
            ' Create an instance of StreamReader to read from a file.
            Dim sr As StreamReader = File.OpenText(Server.MapPath(Session("strdir") + Session("cssfile")))
            Me.lblCSSOutput1.Text = "<strong>" + rs.GetString("12-lblcssoutput1") + ": " & Session("cssfile") & "</strong>"
            ' put all css code into the textarea
            CSSOutput.Text = sr.ReadToEnd()
            ' Close the file
            sr.Close()
            ' Opening a file for editing ends any insert, add or delete mode.
            Session("style") = ""
            Session("addstyle") = ""
            Session("delestyle") = ""
        End If
    End Sub

    ''' <summary>
    ''' define some functions called for various actions of user
    ''' </summary>
    Public Sub cssSave_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim objStreamWriter As StreamWriter
        ' CreateText replaces the file's contents. Because WriteLine adds a line break, each save
        ' appends one more newline after the textarea text.
        objStreamWriter = File.CreateText(Server.MapPath(Session("strdir") + Session("cssfile")))

        objStreamWriter.WriteLine(CSSOutput.Text)
        objStreamWriter.Close()
    End Sub

    Public Sub cssRestore_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim okFile As Boolean
        ' The orig subfolder holds the reference copy. The current file is deleted first because
        ' File.Copy without overwrite fails when the target exists.
        If File.Exists(Server.MapPath(Session("strdir") + "orig/" + Session("cssfile"))) Then
            okFile = True
            Dim cssDel As String = Server.MapPath(Session("strdir") + Session("cssfile"))
            File.Delete(cssDel)
        End If
        If okFile = True Then
            File.Copy(Server.MapPath(Session("strdir") + "orig/" + Session("cssfile")), Server.MapPath(Session("strdir") + Session("cssfile")))
            Session("cssf") = Nothing
            Session("show_css") = Nothing
            ' The textarea is reloaded with the restored contents.
            edit_csssubcss()
        Else
            ' With no orig copy, nothing is deleted or copied, and only the message is shown.
            lblErrMess.Text = rs.GetString("12-lblerrmess")
        End If
    End Sub

    Public Sub Copy_Style(ByVal sender As Object, ByVal e As EventArgs)

        ' Request.Params searches the query, form, cookies and server variables. A missing value
        ' compares equal to "", so with no name only lblErrCopy is set and no file is written.
        If Not Request.Params("copy_style") = "" Then

            Dim stroutput As String

            ' take the content of the new style from the template and if the checkbox is checked the td style will be added to the new style
            Select Case Request.Params("copy_new")
                Case "insert"
                    Dim TemplateFile As String
                    TemplateFile = Server.MapPath(Session("strdir") + "templates/style_temp.css")
                    Dim objStreamReader As StreamReader = New StreamReader(TemplateFile)
                    stroutput = objStreamReader.ReadToEnd()
                    objStreamReader.Close()
                    If Request.Params("copy_td") = "yes" Then
                        Dim strtemp As String
                        Dim strTD As String = Server.MapPath(Session("strdir") + "templates/td_temp.css")
                        Dim objtdStreamReader As StreamReader = New StreamReader(strTD)
                        strtemp = objtdStreamReader.ReadToEnd()
                        objtdStreamReader.Close()
                        ' The td template goes before the style template, separated by a blank
                        ' line.
                        stroutput = strtemp + vbCrLf + vbCrLf + stroutput
                    End If
                    ' Each "#style#" in the combined templates becomes the new name. For example,
                    ' ".#style#" with copy_style "red" gives ".red".
                    stroutput = Replace(stroutput, "#style#", Request.Params("copy_style"))
                Case Else

            End Select

            Select Case Request.Params("copy_new")
                Case "copy"
                    'take the content of the current style for the new style
                    Dim strcopy As New StreamReader(Server.MapPath(Session("strdir") + Session("style")))
                    stroutput = strcopy.ReadToEnd()
                    strcopy.Close()

                    Dim strstyles As String = Session("style")
                    Dim strstyle As String

                    'change the names of elements in the style for create new style
                    strstyle = Left(strstyles, Len(Session("style")) - 4)
                    ' The 1 is the start position, not a count, so every ".blue" becomes ".red".
                    ' ".td-blue" is not matched here because it has no dot before "blue"; the next
                    ' line renames it to ".td-red".
                    stroutput = Replace(stroutput, "." + strstyle, "." + Request.Params("copy_style"), 1)
                    stroutput = Replace(stroutput, LCase(".td-") + strstyle, LCase(".td-") + Request.Params("copy_style"))
                Case Else

            End Select

            'creation of the new style
            Dim stroutputcopy As String
            ' The file name is lowercased while the class names keep the given case: "Red" writes
            ' "red.css" containing ".Red". An existing file of that name is overwritten.
            stroutputcopy = Server.MapPath(Session("strdir") + Path.GetFileName(LCase(Request.Params("copy_style"))) + ".css")
            Dim objStreamWriterNewStyle As StreamWriter = New StreamWriter(stroutputcopy, False)
            objStreamWriterNewStyle.Write(stroutput)
            objStreamWriterNewStyle.Close()

            'copy of the new style in the orig folder
            If Request.Params("copy_orig") = "yes" Then

                ' Writing the same content to orig makes the new style restorable through
                ' cssRestore_Click.
                stroutputcopy = Server.MapPath(Session("strdir") + "orig/" + Path.GetFileName(LCase(Request.Params("copy_style"))) + ".css")
                Dim objStreamWriter As StreamWriter = New StreamWriter(stroutputcopy, False)
                objStreamWriter.Write(stroutput)
                objStreamWriter.Close()
            End If

            Session("style") = ""
            ' Redirecting to a fresh GET rebuilds the file list so the new file appears, and it
            ' ends this request.
            Response.Redirect("csslist_designer1.aspx")

        Else : lblErrCopy.Text = rs.GetString("12-lblerrcopy")
        End If

    End Sub

    Public Sub Del_Style(ByVal sender As Object, ByVal e As EventArgs)
        ' GetFileName keeps the delete inside the styles folder and its orig subfolder.
        ' File.Delete raises no error when the file is already gone.
        Dim DelStyle As String = Path.GetFileName(Request.Params("del_style"))
        File.Delete(Server.MapPath(Session("strdir") + DelStyle))

        File.Delete(Server.MapPath(Session("strdir") + "orig/" + DelStyle))

        Session("delestyle") = ""
        Session("cssf") = Nothing
        Session("show_css") = Nothing
        ' After the delete mode is cleared, the page reloads with a fresh file list.
        Response.Redirect("csslist_designer1.aspx")
    End Sub

End Class
