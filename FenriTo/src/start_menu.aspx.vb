Imports System.Resources
Imports System.ComponentModel
Imports Xheo.Licensing
Imports System.Configuration


Public Class start_menu
    Inherits System.Web.UI.Page
    Public Msg As System.Web.UI.WebControls.Label
    Public UserName As System.Web.UI.HtmlControls.HtmlInputText
    Public UserPass As System.Web.UI.HtmlControls.HtmlInputText
    Public Res As resource = New resource
    Public rs As ResourceSet = Res.rs
    Private pageLicense As License = Nothing

    Sub New()
        pageLicense = LicenseManager.Validate(GetType(start_menu), Me)
    End Sub

    Overloads Overrides Sub Dispose()
        MyBase.Dispose()

        If Not (pageLicense Is Nothing) Then
            pageLicense.Dispose()
            pageLicense = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the cookie refresh in header.aspx on first requests only. A missing or invalid
    ''' utmcookie causes no redirect, so the login form stays reachable.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Page.IsPostBack = False Then
            If Request.Cookies("utmcookie") Is Nothing Then
            ElseIf LoginMark.IsValid(Request.Cookies("utmcookie")) Then
                Dim cook As System.Web.HttpCookie = Request.Cookies("utmlogin_ok")
                If Not LoginMark.IsValid(cook) Then
                    Response.Cookies("utmlogin_ok").Value = LoginMark.Make("utmlogin_ok")
                End If
            End If
        End If
    End Sub
    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
    ''' <summary>
    ''' Both AppSettings comparisons are evaluated. On a match, utmlogin_ok is issued without an
    ''' expiry, so it lasts for the browser session. utmcookie expires CookieExp days later; for
    ''' example, 7 gives a week from now. The header and menu frames are then reloaded.
    ''' </summary>
    Sub Login_Click(ByVal Src As Object, ByVal E As EventArgs)
        If Page.IsPostBack Then
            Dim uname As String = UserName.Value
            Dim upass As String = UserPass.Value
            If uname = ConfigurationSettings.AppSettings("Username") And _
               upass = ConfigurationSettings.AppSettings("Password") Then
                Response.Cookies("utmlogin_ok").Value = LoginMark.Make("utmlogin_ok")
                Response.Cookies("utmcookie").Value = LoginMark.Make("utmcookie")
                Response.Cookies("utmcookie").Expires = Now().AddDays(CInt(ConfigurationSettings.AppSettings("CookieExp")))
                RegisterMenuScript("login_ok.aspx", "loginok", True)
            Else
                Msg.Text = rs.GetString("20-msg")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The header reload is optional, and the block is skipped when its key is already registered
    ''' in this request.
    ''' </summary>
    Private Sub RegisterMenuScript(ByVal url As String, ByVal key As String, ByVal refreshHeader As Boolean)
        Dim strScript As String = "<script language=javascript>"
        If refreshHeader Then
            strScript = strScript & "header('header.aspx');"
        End If
        strScript = strScript & "menu('" & url & "');"
        strScript &= "</"
        strScript &= "script>"
        If Not IsClientScriptBlockRegistered(key) Then
            RegisterClientScriptBlock(key, strScript)
        End If
    End Sub
End Class
