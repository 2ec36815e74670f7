Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Lists the style classes from a stylesheet chosen by the caller so the user can pick one or
''' preview it. A load first checks the login cookie and saves the box, css and lt request values in
''' session. It then reads the stylesheet from a session-built path and collects selectors that
''' start with the file's base name and end in a colon. Each selector becomes a row with a checkbox
''' and a Test Style link back to this page. Those links set the style value that the later request
''' keeps in the teststyle session entry. A license is checked on construction and released in
''' Dispose.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class csslist_ex
    Inherits System.Web.UI.Page
    Public strdir As String
    Public lblCSSOutput As System.Web.UI.WebControls.Label
    Public CSSOutput As TextBox
    Public lblNicerOutput As System.Web.UI.WebControls.Label
    Public Res As resource = New resource()
    Public rs As System.Resources.ResourceSet = Res.rs


    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If (Not (Ei) Is Nothing) Then
            Ei.Dispose()
            Ei = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Holds the license returned by LicenseManager.Validate so Dispose can release it.
    ''' </summary>
    Dim Ei As System.ComponentModel.License = Nothing

    Public Sub New()
        MyBase.New()

        ' The Validate method is associated with a license key in the license.licx
        ' file, and will cause a LicenseException to be thrown if a valid license
        ' key does not exist at runtime.
        Ei = System.ComponentModel.LicenseManager.Validate(GetType(csslist_ex), Me)

    End Sub

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        Dim cookie As HttpCookie = Request.Cookies("utmlogin_ok")
        If Not LoginMark.IsValid(cookie) Then
            Response.Redirect("err.aspx")
        End If

        ' Session values change only when box is sent, so Test Style links, which omit it, keep
        ' the earlier selection.
        If Request("box") <> Nothing Then

            Session("box") = Request("box")
            Session("css") = Path.GetFileName(Request("css"))
            Session("l_t") = Request("lt")

        End If
        ' Cleared on every load, so teststyle is set only when this request carries a style value.
        Session("teststyle") = ""

        strdir = Session("strpath") + Session("b_path") + "/styles/" + Session("css")

        Dim objStreamReader As StreamReader

        objStreamReader = File.OpenText(Server.MapPath(strdir))

        Dim strReadCSS As String

        Try
            strReadCSS = objStreamReader.ReadToEnd()
        Finally
            objStreamReader.Close()
        End Try

        Dim lCommentText As String
        ' Drops the last four characters, e.g. "blue.css" gives "blue".
        lCommentText = Left(Session("css"), Len(Session("css")) - 4)
        ' Line breaks become "<br>" before matching, so the same text can be shown as HTML below.
        strReadCSS = strReadCSS.Replace(vbCrLf, "<br>")
        ' The leading "." is unescaped and matches any character; for ".blueLink:hover {" the
        ' match is ".blueLink:".
        Dim xRegex As New Regex("(." + Regex.Escape(lCommentText) + "[^ \t\n]*):")


        Dim xMatches As MatchCollection
        xMatches = xRegex.Matches(strReadCSS)


        Dim strLink As String = ""
        Dim styleTested As String = ""
        For Each xMatch As Match In xMatches
            If InStr(xMatch.Value, "NN4") >= 1 Or InStr(xMatch.Value, "ActiveNN4") >= 1 Or InStr(xMatch.Value, "Active") >= 1 Then
            Else
                Dim cssName As String
                Dim strName As String
                strName = xMatch.Value
                ' Removing dots and colons turns ".blueLink:" into "blueLink".
                cssName = Replace(strName, ".", "")
                cssName = Replace(cssName, ":", "")

                Dim divClass As String
                If Session("l_t") = cssName.ToString Then
                    divClass = " class=""ColumnDIV"""
                Else
                    divClass = ""
                End If
                ' styleTested holds the previous match, so repeated adjacent selectors such as
                ' ".blueLink:" from ":link" and ":hover" give one row.
                If Not styleTested = xMatch.Value Then
                    ' A ticked style fills the opener's field that box names.
                    strLink = strLink + "<div " + divClass & "><input type=""checkbox"" value=""" + cssName + """ onClick=""" + Markup.Pick(Session("box")) + """>&nbsp;<a href=""csslist_ex.aspx?style=" + cssName + """>Test Style</a>&nbsp;&nbsp;&nbsp;<strong>" + cssName + "</strong></div>"
                End If
            End If
            styleTested = xMatch.Value
        Next

        ' display link and description
        lblNicerOutput.Text = "<link href=" + strdir + " rel=""stylesheet"" type=""text/css"">" + strLink
        ' Subcss shows the whole stylesheet text and clears any style under test.
        If Request.Params("Subcss") <> "" Then
            Session("teststyle") = ""
            lblCSSOutput.Text = strReadCSS
        End If
        If Request.Params("style") <> "" Then
            set_teststyle()
        End If

    End Sub

    Public Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        ' Newlines are flattened so the message travels as a single query-string value.
        Dim strerror As String = Replace(Server.GetLastError.ToString(), Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" + Server.UrlEncode(strerror))
    End Sub

    Private Sub set_teststyle()
        ' An empty style leaves teststyle as Page_Load cleared it.
        Select Case Request.Params("style")
            Case ""
            Case Else
                Session("teststyle") = Request.Params("style")
        End Select
    End Sub
End Class
