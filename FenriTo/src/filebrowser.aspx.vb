Imports System.IO

Public Class filebrowser
    Inherits System.web.UI.Page

    Public upLink As System.Web.UI.WebControls.HyperLink
    Public upLink1 As System.Web.UI.WebControls.HyperLink
    Public txtCurrentDir As System.Web.UI.WebControls.Label
    Public txtListing As System.Web.UI.WebControls.Label
    Public Res As New FenriTo.resource
    Public rs As Resources.ResourceSet = Res.rs
    Private license As System.ComponentModel.License = Nothing

    Public Sub New()
        license = System.ComponentModel.LicenseManager.Validate(GetType(filebrowser), Me)
    End Sub

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not license Is Nothing Then
            license.Dispose()
            license = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Lists one folder under the application root. Subfolders link back here with their full path
    ''' in d, and .aspx, .htm or .html files get a checkbox whose click script comes from
    ''' Markup.Pick with Session box.
    ''' </summary>
    Sub Page_Load(sender As Object, e As EventArgs)
        
        ' Box is kept in session because folder links only pass d, so later pages of the browse
        ' still see the value.
        If Request("box") <> Nothing then
            Session("box") = Request("box")
        end if

        Dim dropFolder As String
        Dim currentDir As System.IO.DirectoryInfo
        Dim currentFiles As System.IO.FileInfo()
        Dim i As Integer
       

            ' A missing folder, denied access or any other failure replaces the whole listing with
            ' the exception message.
            Try
            ' Initialise variables
            Dim strParentDir As String = ""
            Dim strCurrentDir As String = ""
            Dim strRelPath As String
            Dim currentSubDirs As System.IO.DirectoryInfo()

                If Request.QueryString("d") Is Nothing Then
                    dropFolder = Request.PhysicalApplicationPath
                Else
                    dropFolder = Request.QueryString("d")
                End If

                ' A d equal to the root without its trailing separator, such as C:\site for
                ' C:\site\, is mapped to the root so the comparisons below match.
                If dropFolder = Left(Request.PhysicalApplicationPath, Len(Request.PhysicalApplicationPath) - 1) Then
                    dropFolder = Request.PhysicalApplicationPath
                End If

                ' GetFullPath resolves .. segments first, then a case-insensitive prefix test
                ' sends any folder outside the application root back to the root.
                dropFolder = System.IO.Path.GetFullPath(dropFolder)
                If Not LCase(dropFolder).StartsWith(LCase(Request.PhysicalApplicationPath)) Then
                    dropFolder = Request.PhysicalApplicationPath
                End If

                strCurrentDir = dropFolder
                ' The parent is everything before the last separator: C:\site\docs gives C:\site,
                ' and a drive-only result C: gets its backslash back.
                strParentDir = strCurrentDir.Substring(0, strCurrentDir.LastIndexOf(System.IO.Path.DirectorySeparatorChar))
                strParentDir = strParentDir + IIf(strParentDir.EndsWith(":"), "\", "")

                ' The up links are only set below the root, so at the root they keep their own
                ' NavigateUrl.
                If strCurrentDir.ToString() <> Request.PhysicalApplicationPath Then
                    upLink.NavigateUrl = "filebrowser.aspx?d=" & Server.UrlEncode(strParentDir)
                    upLink1.NavigateUrl = "filebrowser.aspx?d=" & Server.UrlEncode(strParentDir)
                End If
                txtCurrentDir.Text = rs.GetString("17-address") & ": <b>" & Server.HtmlEncode(strCurrentDir) & "</b>"

                ' The root prefix becomes /, so C:\site\docs turns into /docs, then /docs/ after
                ' the slash and separator steps; the root itself stays /.
                strRelPath = Replace(strCurrentDir, Request.PhysicalApplicationPath, "/")
                If strRelPath <> "/" Then
                    strRelPath = strRelPath & "/"
                End If
                strRelPath = Replace(strRelPath, "\", "/")

                '---Show info-----
                currentDir = New System.IO.DirectoryInfo(strCurrentDir)
                currentSubDirs = currentDir.GetDirectories()

                currentFiles = currentDir.GetFiles()
                txtListing.Text = "<table width=""100%"" border=""0"" cellspacing=""1"" cellpadding=""0"">"
                For i = 0 To (currentSubDirs.Length - 1)
                    ' Folder paths are URL-encoded for the query string, then HTML-encoded for the
                    ' href attribute.
                    txtListing.Text = txtListing.Text & "<tr><td width=""50%"">&nbsp;&nbsp;<img src=""images/folder.gif"">&nbsp;<a href=""filebrowser.aspx?d=" & Server.HtmlEncode(Server.UrlEncode(currentSubDirs(i).FullName)) & """ class=""entry"">" & Server.HtmlEncode(currentSubDirs(i).Name) & "</a></td><td valign=""bottom"">" & currentSubDirs(i).LastWriteTime & "</td></tr>"
                Next

                For i = 0 To (currentFiles.Length - 1)
                    Dim file_check As Boolean
                    ' Only these three extensions, compared in lower case, become selectable;
                    ' every other file gets a plain icon.
                    If LCase(currentFiles(i).Extension) = ".aspx" Or LCase(currentFiles(i).Extension) = ".htm" Or LCase(currentFiles(i).Extension) = ".html" Then
                        file_check = True
                    Else
                        file_check = False
                    End If
                    txtListing.Text = txtListing.Text & "<tr><td width=""50%"">"
                    If file_check = True Then
                        ' A ticked page fills the opener's field that box names.
                        txtListing.Text += "&nbsp;<input type=""checkbox"" name=""check"" value=""" & Server.HtmlEncode(strRelPath & _
                        currentFiles(i).Name) & """ onClick=""" & Markup.Pick(Session("box")) & """>&nbsp;"
                    Else
                        txtListing.Text = txtListing.Text & "&nbsp;&nbsp;<img src=""images/file.gif"">&nbsp;"
                    End If
                    ' Each file row shows its name and its site-relative path, such as
                    ' /docs/page.htm.
                    txtListing.Text = txtListing.Text & Server.HtmlEncode(currentFiles(i).Name) & "</td><td valign=""bottom"">" & Server.HtmlEncode(strRelPath & _
                        currentFiles(i).Name) & "</td></tr>"
                Next
                txtListing.Text = txtListing.Text & "</table>"
            Catch excp As Exception
                ' An error has occured, display a message.
                txtListing.Text = "Error retrieving directory info: " & Server.HtmlEncode(excp.Message)
            End Try
        ' Set after the Try block, so the up link caption is filled even when the listing fails.
        upLink1.Text = rs.GetString("17-uplink1")

    End Sub

End Class
