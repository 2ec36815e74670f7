Imports System.Resources
Imports System.ComponentModel
Imports Xheo.Licensing
Imports System.Configuration


Public Class index
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The setting is read while the page object is constructed; CInt turns a missing setting into
    ''' 0 and throws on non-numeric text.
    ''' </summary>
    Public IframeHeight As Integer = CInt(ConfigurationSettings.AppSettings("IframeHeight"))
    Public str_width As String
    Public ErrMess As System.Web.UI.WebControls.Label
    Public devtable As System.Web.UI.HtmlControls.HtmlContainerControl
  Public Res As resource = New resource
  Public rs As ResourceSet = Res.rs
  Private pageLicense As License = Nothing

  Sub New()
    pageLicense = LicenseManager.Validate(GetType(index), Me)
  End Sub
  Overloads Overrides Sub Dispose()
    MyBase.Dispose()
    If Not (pageLicense Is Nothing) Then
      pageLicense.Dispose()
      pageLicense = Nothing
    End If
  End Sub
    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
    ''' <summary>
    ''' If the slidemenu license check fails, the page redirects with a fixed LicenseException
    ''' message before anything else runs.
    ''' </summary>
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Dim lic As New slidemenu
        If lic.checklic() = False Then
            Response.Redirect("error.aspx?errmess=" & "System.ComponentModel.LicenseException")
            Exit Sub
        End If

        ' A browser without JavaScript follows the noscript refresh written below back here with
        ' utm_noscript set. That marks the session, shows the message and hides the designer
        ' table. Once the session flag exists, the refresh tag is no longer written.
        If Request("utm_noscript") <> "" Then
            Session("utm_noscript") = "ok"
            ErrMess.Text = "You must activate Javascript in your browser!<br>1. Activate javascript in your browser.<br>2. Close this Window and reopen designer."
            devtable.Visible = False
        End If

        If Session("utm_noscript") Is Nothing Then
            Dim ref As String
            ' The query and form data are carried into the refresh URL. For query a=1 and form
            ' b=2, the target is the page URL plus ?utm_noscript=true&a=1&b=2.
            Select Case Request.QueryString.ToString
                Case ""
                    ref = ""
                Case Else
                    ref = "&" & Request.QueryString.ToString
            End Select
            Dim formData As String
            Select Case Request.Form.ToString
                Case ""
                    formData = ""
                Case Else
                    formData = "&" & Request.Form.ToString
            End Select

            Dim str_veri As String = ref & formData
            Response.Write("<noscript><meta http-equiv=" & Chr(34) & "refresh" & Chr(34) & " content=" & Chr(34) & "0;URL=" & Request.ServerVariables("URL") & "?utm_noscript=true" & str_veri & Chr(34) & "></noscript>")
        End If

        If Request.Browser.Browser = "Opera" Then
            str_width = "757"
        Else
            str_width = "748"
        End If
        ' The version is compared as text by its first character only, so Netscape 4.78 gives "4"
        ' < "5" and is refused.
        If Request.Browser.Browser = "Netscape" Then
            If Microsoft.VisualBasic.Left(Request.Browser.Version, 1) < "5" Then
                ErrMess.Text = "This browser version is not supported !"
                devtable.Visible = False
            End If
        End If

    End Sub
End Class
