Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.IO
Imports Xheo.Licensing

''' <summary>
''' Page that browses the image folder tree under the session's image root. It shows thumbnails of
''' the GIF, JPG and PNG files in the selected subfolder and handles uploading and deleting files
''' there.
''' </summary>
<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> Public Class imagelist
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Path of the selected subfolder relative to the image root, ending in "/", or empty at the
    ''' root. It is put before file names in checkbox values and in the comparison that highlights
    ''' the selected row.
    ''' </summary>
    Public strquerystring As String
    Public Folders As DataList
    Public dlPictures As DataList
    Public CmdUpload As System.Web.UI.HtmlControls.HtmlInputButton
    Public Res As New resource
    ''' <summary>
    ''' Resource set taken from Res, which supplies the page's label texts by keys such as
    ''' "18-open".
    ''' </summary>
    Public rs As System.Resources.ResourceSet = Res.rs

    ''' <summary>
    ''' License granted when the page object is built, kept here so Dispose can release it.
    ''' </summary>
    Dim du As License = Nothing

    Public Sub New()

        MyBase.New()

        du = LicenseManager.Validate(GetType(imagelist), Me)

    End Sub


    ''' <summary>
    ''' Disposes the base page first, then the license. Setting du to Nothing makes a second call do
    ''' nothing more.
    ''' </summary>
    Public Overloads Sub Dispose()


        MyBase.Dispose()
        If Not Me.du Is Nothing Then
            CType(Me.du, IDisposable).Dispose()
            Me.du = Nothing
        End If

    End Sub


    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        Dim myList As ArrayList
        Dim imgList As ArrayList
        Dim intW As Integer ' width
        Dim intH As Integer ' height
        Dim intLoopCount As Integer
        Dim i As Integer
        Dim y As Integer
        Dim dir As DirectoryInfo
        Dim dirs() As DirectoryInfo
        Dim dir1 As DirectoryInfo
        Dim dirs1() As DirectoryInfo
        Dim dir2 As DirectoryInfo
        Dim dirs2() As DirectoryInfo
        Dim fileEntries() As String
        Dim Item As String
        Dim strlink As String
        Dim strbg As String
        Dim strImagePath As String
        Dim drImages As System.Drawing.Image
        Dim dblFactor As Double
        Dim strText As String
        Dim strtext2 As String
        Dim strtext3 As String
        Dim strIcon As String
        Dim strStrongBegin As String
        Dim strStrongEnd As String

        ' Response.Redirect ends the response, so nothing below runs without a valid login cookie.
        If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If

        ' The folder tree and thumbnails are built only on the first request; postbacks such as
        ' the upload button skip this.
        If Not Page.IsPostBack Then

            ' The box and sel values are kept in session so later requests can build checkbox
            ' scripts and highlight the selected image.
            If Request("box") <> vbNullString Then
                Session("box") = Request("box")
                Session("sel") = Request("sel")
            End If

            ' Any dir value other than "self" becomes the new subfolder with a slash added. For
            ' example, dir=animals/cats gives sdir "animals/cats/". The value "self" keeps the
            ' current sdir, which redirects after an upload or delete rely on.
            If Request.QueryString("dir") <> "" Then
                Session("xdir") = Request.QueryString("dir")
                Dim c As System.Collections.Specialized.NameValueCollection
                c = Request.QueryString
                If c("dir") <> "self" Then
                    Session("sdir") = Request.QueryString("dir") & "/"
                End If
                ' Makes sure strquerystring ends in "/" even if sdir was stored without one.
                If Not Right(Session("sdir"), 1) = "/" Then
                    strquerystring = Session("sdir") & "/"
                Else
                    strquerystring = Session("sdir")
                End If

            Else

                ' With no dir and no stored subfolder, the page starts at the root of the image
                ' folder.
                If Session("sdir") = "" Then
                    strquerystring = ""
                    Session("sdir") = ""
                    Session("imgroot") = "/m_i/"
                Else
                    If Not Right(Session("sdir"), 1) = "/" Then
                        strquerystring = Session("sdir") & "/"
                    Else
                        strquerystring = Session("sdir")
                    End If
                End If

            End If

            ' dir=default went through the branch above and stored "default/". This resets that to
            ' the root.
            If Request.QueryString("dir") = "default" Then
                strquerystring = ""
                Session("sdir") = ""
                Session("imgroot") = "/m_i/"
            End If

            ' URL of the image root, built from two session values plus "/m_i/". It is used both
            ' as a link prefix and, through MapPath, as the disk location.
            Session("idir") = Session("strpath") + Session("b_path") + "/m_i/"

            myList = New ArrayList()
            strText = ""
            strtext2 = ""
            strtext3 = ""

            dir = New DirectoryInfo(Server.MapPath(Session("idir")))
            dirs = dir.GetDirectories()

            ' The first entry links back to the root and shows the currently open path,
            ' HTML-encoded.
            myList.Add("<img src=""" + Session("idir") + "sys/folderopen.gif"" align=""absmiddle"">&nbsp;<a href=""imagelist.aspx?dir=default""><strong>" & _
                rs.GetString("18-general") & " ""m_i"" " & rs.GetString("18-folder") & _
                "</strong></a><br>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & rs.GetString("18-open") & _
                ": <strong>" + Server.HtmlEncode(Session("imgroot") & Session("sdir")) + "</strong>")

            ' Three nested loops list folders up to three levels below the root; deeper folders
            ' are not shown.
            For intLoopCount = 0 To dirs.Length - 1

                ' InStr returning 1 means sdir starts with this folder's path plus "/". Every
                ' folder on the open path is drawn open and bold. With sdir "animals/cats/", both
                ' "animals" and "animals/cats" are highlighted.
                If InStr(Session("sdir"), dirs(intLoopCount).Name & "/") = 1 Then
                    strIcon = "sys/folderopen.gif"
                    strStrongBegin = "<strong>"
                    strStrongEnd = "</strong>"
                Else
                    strIcon = "sys/folder.gif"
                    strStrongBegin = ""
                    strStrongEnd = ""
                End If

                ' Only the link for "sys" and "_notes" folders is skipped. The code below still
                ' descends into them.
                If LCase(dirs(intLoopCount).Name) <> "sys" And Not LCase(dirs(intLoopCount).Name) = "_notes" Then
                    strText = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<img src=""" + Session("idir") + strIcon + """ align=""absmiddle"">&nbsp;<a href=""imagelist.aspx?dir="
                    ' The name is URL-encoded for the link target, but the visible text uses the
                    ' raw name.
                    strText = strText & Server.UrlEncode(dirs(intLoopCount).Name)
                    strText = strText & """>" & strStrongBegin & dirs(intLoopCount).Name & strStrongEnd
                    strText &= "</a><br>"
                    myList.Add(strText)
                End If

                ' Child folders are found by appending the folder names to the mapped root path.
                dir1 = New DirectoryInfo(Server.MapPath(Session("idir")) & dirs(intLoopCount).Name & "/")
                dirs1 = dir1.GetDirectories()

                For i = 0 To dirs1.Length - 1

                    If InStr(Session("sdir"), dirs(intLoopCount).Name & "/" & dirs1(i).Name & "/") = 1 Then
                        strIcon = "sys/folderopen.gif"
                        strStrongBegin = "<strong>"
                        strStrongEnd = "</strong>"
                    Else
                        strIcon = "sys/folder.gif"
                        strStrongBegin = ""
                        strStrongEnd = ""
                    End If

                    If Not LCase(dirs1(i).Name) = "sys" And LCase(dirs1(i).Name) <> "_notes" Then
                        strtext2 = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<img src=""" + Session("idir") + strIcon + """ align=""absmiddle"">&nbsp;<a href=""imagelist.aspx?dir="
                        strtext2 &= Server.UrlEncode(dirs(intLoopCount).Name & "/" & dirs1(i).Name)
                        strtext2 = strtext2 & """>" & strStrongBegin & dirs1(i).Name & strStrongEnd
                        strtext2 &= "</a><br>"
                        myList.Add(strtext2)
                    End If

                    dir2 = New DirectoryInfo(Server.MapPath(Session("idir")) & dirs(intLoopCount).Name & "/" & dirs1(i).Name & "/")
                    dirs2 = dir2.GetDirectories()

                    For y = 0 To dirs2.Length - 1

                        If InStr(Session("sdir"), dirs(intLoopCount).Name & "/" & dirs1(i).Name & "/" & dirs2(y).Name & "/") = 1 Then
                            strIcon = "sys/folderopen.gif"
                            strStrongBegin = "<strong>"
                            strStrongEnd = "</strong>"
                        Else
                            strIcon = "sys/folder.gif"
                            strStrongBegin = ""
                            strStrongEnd = ""
                        End If

                        If Not LCase(dirs2(y).Name) = "sys" And LCase(dirs2(y).Name) <> "_notes" Then
                            strtext3 = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<img src=""" + Session("idir") + strIcon + """ align=""absmiddle"">&nbsp;<a href=""imagelist.aspx?dir="
                            strtext3 = strtext3 & Server.UrlEncode(dirs(intLoopCount).Name & "/" & dirs1(i).Name & "/" & dirs2(y).Name)
                            strtext3 = strtext3 & """>" & strStrongBegin & dirs2(y).Name & strStrongEnd
                            strtext3 &= "</a><br>"
                            myList.Add(strtext3)
                        End If

                    Next
                Next
            Next

            Folders.DataSource = myList
            Folders.DataBind()

            ' URL of the open folder. It is mapped to disk to list the files and used directly as
            ' the src of each thumbnail.
            strImagePath = Session("idir") & Session("sdir")
            imgList = New ArrayList()

            Dim strdirPath As String = Server.MapPath(strImagePath)
            Dim strlookFor As String = "*.*"
            fileEntries = System.IO.Directory.GetFiles(strdirPath, strlookFor)

            For Each Item In fileEntries
                'load up array, with files but only if it is a png, gif or jpg.
                If LCase(Path.GetExtension(Item)) = ".gif" Or LCase(Path.GetExtension(Item)) = ".jpg" Or LCase(Path.GetExtension(Item)) = ".png" Then
                    ' The image is loaded only to read its dimensions and is disposed after its
                    ' row is built.
                    drImages = System.Drawing.Image.FromFile(Item)
                    intH = drImages.Height
                    intW = drImages.Width
                    'see if we need to re-size the image for the thumbnail.
                    If intW > 250 Or intH > 250 Then
                        If (intH - 250) > (intW - 250) Then
                            dblFactor = 250 / intH
                        Else
                            dblFactor = 250 / intW
                        End If
                        intW = CInt(intW * dblFactor)
                        intH = CInt(intH * dblFactor)
                    End If
                    ' The row gets a highlight colour when its relative path equals the sel value
                    ' stored earlier.
                    If Session("sel") = strquerystring.ToString & Path.GetFileName(Item).ToString Then
                        strbg = " bgcolor=""#ffcc00"""
                    Else
                        strbg = ""
                    End If
                    ' openImage receives the extension without its dot, the URL, the original
                    ' width and height, and the file name. The checkbox value is the path relative
                    ' to the root, and its onClick script comes from the stored box value. The
                    ' delete link passes dir=self so the same folder stays open.
                    strlink = "<table width=""100%"" cellspacing=""0"" cellpadding=""0""><tr" & strbg & ">" & _
                                 "<td width=""50%"" align=""left""><img src=""" & strImagePath & Path.GetFileName(Item) & _
                                """ height=""" & intH & """ width=""" & intW & _
                                """ border=""1"" align=""absmiddle"" class=""udcurs"" OnClick=""openImage('" & _
                                 Replace(Path.GetExtension(Item), ".", "", 1, -1, CompareMethod.Binary) & _
                                "','" & strImagePath & Path.GetFileName(Item) & "','" & drImages.Width & "','" & drImages.Height & _
                                "','" & Path.GetFileName(Item) & "','','');"">&nbsp;" & _
                                "<font face=""arial"" size=""1"">" & drImages.Width & _
                                "x" & drImages.Height & "</font></td>" & _
                                "<td width=""10%""  align=""left""><input type=""checkbox"" name=""check"" value=""" & _
                                strquerystring & Path.GetFileName(Item) & """ onClick=""" & _
                                Markup.Pick(Session("box")) & """></td><td width=""40%""  align=""left"">" & _
                                "<div class=""text""><a href=""imagelist.aspx?FileDelete=" & Server.UrlEncode(Path.GetFileName(Item)) & _
                                "&dir=self"">" & rs.GetString("18-del") & "</a>&nbsp;&nbsp;" & Path.GetFileName(Item) & "</div>" & _
                                "</td></tr></table>"

                    imgList.Add(strlink)

                    drImages.Dispose()
                End If
            Next

            dlPictures.DataSource = imgList
            dlPictures.DataBind()
            ' DataBind has already created the list items, so clearing the source afterwards
            ' leaves the rendered rows intact.
            imgList.Clear()
        End If

        ' Deletion is checked on every request, postbacks included, after the listing is built.
        If Request.QueryString("FileDelete") <> "" Then
            del()
        End If

        ' The upload button label is set on every request, including postbacks.
        CmdUpload.Value = rs.GetString("18-upload")

    End Sub


    ''' <summary>
    ''' The last server error is flattened to one line and passed, URL-encoded, to the error page in
    ''' its query string.
    ''' </summary>
    Public Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim strError As String = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(strError))
    End Sub


    ''' <summary>
    ''' Saves each posted file into the open folder, then redirects with dir=self so the listing is
    ''' rebuilt for the same folder. Empty files, files that fail the type checks and targets
    ''' outside the image root are skipped without a message.
    ''' </summary>
    Sub UploadFile(ByVal Sender As Object, ByVal E As EventArgs)
        Dim x As Integer
        Dim postedFile As HttpPostedFile
        Dim allSize As Integer
        Dim strFilename As String
        Dim filetype As String

        For x = 0 To Request.Files.Count - 1
            If Not Request.Files(x) Is Nothing Then
                ' Keeps only the part after the last backslash. If there is none, LastIndexOf
                ' gives -1 and Substring(0) keeps the whole name.
                strFilename = Request.Files(x).FileName.Substring(Request.Files(x).FileName.LastIndexOf("\") + 1)
                filetype = Request.Files(x).ContentType
                allSize = Request.Files(x).ContentLength
                If allSize > 0 Then
                    ' JPEG and GIF are accepted by MIME type, but PNG only by its name. In every
                    ' case the extension must also be .gif, .jpg or .png.
                    If ((filetype = "image/pjpeg") Or (filetype = "image/jpeg") Or (filetype = "image/gif") Or (Right(LCase(strFilename), 4) = ".png")) And _
                       (LCase(Path.GetExtension(strFilename)) = ".gif" Or LCase(Path.GetExtension(strFilename)) = ".jpg" Or LCase(Path.GetExtension(strFilename)) = ".png") Then
                        postedFile = Request.Files(x)
                        ' The target combines the image root, the open subfolder and the client's
                        ' file name. IsInImageFolder then checks where it really resolves.
                        Dim strTarget As String = Server.MapPath(Session("idir") + Session("sdir") + strFilename)
                        If IsInImageFolder(strTarget) Then
                            postedFile.SaveAs(strTarget)
                        End If
                    End If
                End If
            End If
        Next x
        Response.Redirect("imagelist.aspx?dir=self")
    End Sub

    ''' <summary>
    ''' Removes the file named in the FileDelete query value from the open folder, if it resolves
    ''' inside the image root. It then redirects to reload the same folder. Any exception in the
    ''' block, such as a locked file, writes a message to the page instead.
    ''' </summary>
    Private Sub del()

        Dim fileName As String = Request.QueryString("FileDelete")
        Try
            Dim strTarget As String = Server.MapPath(Session("idir") + Session("sdir") + fileName)
            If IsInImageFolder(strTarget) Then
                System.IO.File.Delete(strTarget)
            End If
            Response.Redirect("imagelist.aspx?dir=self")
        Catch ex As Exception
            Response.Write("<font face=""arial"" size =""2"" color=""#ffffff""><strong>This Image is in Process use ! You can't delete this File</strong></font>")
        End Try
    End Sub

    ''' <summary>
    ''' Both paths go through GetFullPath, so "..\" segments are resolved before comparing. For
    ''' example, a root of C:\site\m_i\ and a file of C:\site\m_i\..\web.config resolve to
    ''' C:\site\web.config, which fails. The trailing separator stops a sibling such as
    ''' C:\site\m_i2\ from matching. The length test rejects the root itself, and lowercasing both
    ''' paths makes the match case-insensitive.
    ''' </summary>
    Private Function IsInImageFolder(ByVal strFile As String) As Boolean
        Dim strBase As String = Path.GetFullPath(Server.MapPath(Session("idir")))
        If Not strBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            strBase &= Path.DirectorySeparatorChar
        End If
        Dim strFull As String = Path.GetFullPath(strFile)
        Return strFull.Length > strBase.Length AndAlso strFull.ToLower().StartsWith(strBase.ToLower())
    End Function
End Class
