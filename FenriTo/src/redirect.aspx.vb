Imports System.Resources
Imports System.ComponentModel
Imports System.Web
Imports Xheo.Licensing


Public Class redirect
    Inherits System.Web.UI.Page
    Public picker As String = "colorsystem/picker_site.gif"
  Public Res As resource = New resource
    Public rs As ResourceSet = Res.rs
  Private pageLicense As License = Nothing

  Sub New()
    pageLicense = LicenseManager.Validate(GetType(redirect), Me)
  End Sub
  Overloads Overrides Sub Dispose()
    MyBase.Dispose()
    If Not (pageLicense Is Nothing) Then
      pageLicense.Dispose()
      pageLicense = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Without a valid login marker the redirect ends the request. With a non-empty m_sel, the box
  ''' value is copied into Session box1 even when box is absent.
  ''' </summary>
  Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Dim cook As HttpCookie
        cook = Request.Cookies("utmlogin_ok")
        If Not LoginMark.IsValid(cook) Then
            Response.Redirect("err.aspx")
        End If
        If Request("m_sel") <> "" Then
            Session("box1") = Request("box")
        End If
    End Sub
    Overridable Sub Page_Error(ByVal Source As Object, ByVal E As EventArgs)
        Dim mystr As String
        mystr = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        Response.Redirect("error.aspx?errmess=" & Server.UrlEncode(mystr))
    End Sub
End Class
