Imports System.Resources
Imports System.ComponentModel
Imports System.Web
Imports Xheo.Licensing

''' <summary>
''' The constructor passes this type to LicenseManager.Validate, which reads this provider attribute
''' and throws a LicenseException when no license is granted, so the page is never built without
''' one.
''' </summary>
<LicenseProvider(GetType(ExtendedLicenseProvider))> _
Public Class drop_node
    Inherits System.Web.UI.Page
    Public Reload As System.Web.UI.WebControls.Button
    Public Res As resource = New resource
    Public rs As ResourceSet = Res.rs
    Private pageLicense As License = Nothing

    Sub New()
        pageLicense = LicenseManager.Validate(GetType(drop_node), Me)
    End Sub

    ''' <summary>
    ''' Base disposal runs first, then the license taken in the constructor is released; setting the
    ''' field to Nothing makes a second Dispose call skip the release.
    ''' </summary>
    Overloads Overrides Sub Dispose()
        MyBase.Dispose()

        If Not (pageLicense Is Nothing) Then
            pageLicense.Dispose()
            pageLicense = Nothing
        End If
    End Sub
    Sub Page_Load(sender As Object, e As EventArgs)
        Reload.Text = rs.GetString("16-butt")
    End Sub
    ''' <summary>
    ''' Response.Redirect ends the response when the login marker is invalid, so the script that
    ''' reloads the menu frame with menu.aspx is only registered for a valid marker.
    ''' </summary>
    Sub Reload_Drop(sender As Object, e As EventArgs)
        Dim cook As HttpCookieCollection = Request.Cookies
        If Not LoginMark.IsValid(cook("utmlogin_ok")) Then
            Response.Redirect("err.aspx")
        End If
        Dim strJavaScript As String = "<script language=javascript>"
        strJavaScript &= "menu('menu.aspx');"
        strJavaScript &= "</"
        strJavaScript &= "script>"
        If Not IsClientScriptBlockRegistered("drop_nodes_komplett") Then
            RegisterClientScriptBlock("drop_nodes_komplett", strJavaScript)
        End If
    End Sub
    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        ' Line breaks in the exception text become spaces, so the whole message fits in one
        ' URL-encoded query value for error.aspx.
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
End Class
