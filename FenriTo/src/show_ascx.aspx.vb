Imports System.Resources
Imports System.ComponentModel
Imports Xheo.Licensing
Imports System.Web.UI
Imports System.Text
Imports System


Public Class show_ascx
    Inherits System.Web.UI.Page
    Public strdir As String
    Public lblCSSOutput As System.Web.UI.WebControls.Label
    Public Res As resource = New resource
    Public rs As ResourceSet = Res.rs
    Private pageLicense As License = Nothing

    Sub New()
        pageLicense = LicenseManager.Validate(GetType(show_ascx), Me)
    End Sub

    Overloads Overrides Sub Dispose()
        MyBase.Dispose()

        If Not (pageLicense Is Nothing) Then
            pageLicense.Dispose()
            pageLicense = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Requires the login marker, then remembers the requested ascx name in the session, so later
    ''' requests without the parameter show the same file.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Dim cook As System.Web.HttpCookie = Request.Cookies("utmlogin_ok")
        If Not LoginMark.IsValid(cook) Then
            Response.Redirect("err.aspx")
        End If
        If Request("ascx") <> "" Then
            Session("ascx") = Request("ascx")
        End If
        Dim strbase As String
        ' The mode comes from the application Cache that header.aspx sets; if it was never set,
        ' ToString on Nothing throws and Page_Error handles it.
        If Cache("utm_db_conn").ToString = "OleDbConn" Then
            strbase = Session("strpath") + Session("b_path") + "/menus_oledb/"
        Else
            strbase = Session("strpath") + Session("b_path") + "/menus_sql/"
        End If
        ' For example, strpath /app, b_path /site and ascx nav in OleDb mode give
        ' /app/site/menus_oledb/nav.ascx.
        strdir = strbase + Session("ascx") + ".ascx"
        If IsInsideFolder(Server.MapPath(strdir), Server.MapPath(strbase)) AndAlso System.IO.File.Exists(Server.MapPath(strdir)) = True Then
            Dim sr As System.IO.StreamReader = System.IO.File.OpenText(Server.MapPath(strdir))
            Dim strPresentationLines As String
            strPresentationLines = sr.ReadToEnd
            lblCSSOutput.Text = udrep(strPresentationLines)
            sr.Close()
        Else
            lblCSSOutput.Text = rs.GetString("21-msg4")
        End If
    End Sub
    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
    ''' <summary>
    ''' Both paths are normalized so .. segments are resolved, and a trailing separator is ensured
    ''' so a sibling folder such as menus_oledb2 cannot match as a prefix. The file must be strictly
    ''' longer than the folder path, and the prefix test ignores case. For example,
    ''' menus_oledb\..\x.ascx normalizes outside the folder and returns False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal filePath As String, ByVal folderPath As String) As Boolean
        Dim fullFile As String = System.IO.Path.GetFullPath(filePath)
        Dim fullFolder As String = System.IO.Path.GetFullPath(folderPath)
        If Not fullFolder.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            fullFolder &= System.IO.Path.DirectorySeparatorChar
        End If
        If fullFile.Length <= fullFolder.Length Then
            Return False
        End If
        Return String.Compare(fullFile, 0, fullFolder, 0, fullFolder.Length, True, System.Globalization.CultureInfo.InvariantCulture) = 0
    End Function
    ''' <summary>
    ''' The file text is HTML-encoded so markup is shown rather than run, and CRLF pairs become BR
    ''' tags. The German letters that HtmlEncode writes as numeric entities are then put back as
    ''' literal characters. No return type is declared, so the result is an Object.
    ''' </summary>
    Function udrep(ByVal str As Object)
        Dim OldString As String = CType(str, String)
        Dim NewString As String
        NewString = Server.HtmlEncode(OldString)
        NewString = Replace(NewString, vbCrLf, "<BR>")
        NewString = Replace(NewString, "&#196;", "Ä")
        NewString = Replace(NewString, "&#214;", "Ö")
        NewString = Replace(NewString, "&#220;", "Ü")
        NewString = Replace(NewString, "&#228;", "ä")
        NewString = Replace(NewString, "&#246;", "ö")
        NewString = Replace(NewString, "&#252;", "ü")
        NewString = Replace(NewString, "&#223;", "ß")
        udrep = NewString
    End Function

End Class
