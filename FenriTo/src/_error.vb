Imports Microsoft.VisualBasic

''' <summary>
''' Error page that picks one of three panels from the errmess query value. Each other page's
''' Page_Error sends the full error text here in that value.
''' </summary>
Public Class _error
    Inherits System.Web.UI.Page
    
    Public sess As System.Web.UI.WebControls.PlaceHolder
    Public er As System.Web.UI.WebControls.PlaceHolder
    Public er1 As System.Web.UI.WebControls.PlaceHolder
    Public errMess As System.Web.UI.WebControls.Label
    Public errMess1 As System.Web.UI.WebControls.Label
    Public Res As New FenriTo.resource
    ''' <summary>
    ''' Field initializers run in declaration order, so Res is already built when its resource set
    ''' is read here.
    ''' </summary>
    Public rs As Resources.ResourceSet = Res.rs
    Private license As System.ComponentModel.License = Nothing

    Public Sub New()
        ' Validate raises a LicenseException when no valid licence is found, so the page cannot be
        ' built without one.
        license = System.ComponentModel.LicenseManager.Validate(GetType(_error), Me)
    End Sub

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not license Is Nothing Then
            license.Dispose()
            license = Nothing
        End If
    End Sub

    Sub Page_Load(sender As Object, e As EventArgs)
        Dim errstr As String = Request("errmess")

        ' The first match wins. An index-out-of-range error shows only the sess panel, and a
        ' licence error shows er1 with its message. Any other text, or no errmess at all (InStr of
        ' an empty value returns 0), shows er.
        If InStr(errstr, "System.IndexOutOfRangeException:") >= 1 Then
            sess.Visible = true
            Exit Sub
        ElseIf InStr(Request("errmess"), "System.ComponentModel.LicenseException:") >= 1 then
            er1.Visible = true
            errMess1.Text = rs.GetString("16-err-code1")
            Exit Sub
        Else
            er.Visible = true
            errMess.Text = rs.GetString("16-err-code2")
            Exit Sub
        End If

    End Sub


    '------- Error Handler -------
    Sub Page_Error(Source As Object, E As EventArgs)
        Dim errmess As String
        ' Line breaks become spaces so the whole error text, stack trace included, travels as one
        ' query value.
        errmess = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        ' An error of this page while it shows a message is left to the host: no redirect to itself again.
        If Request("errmess") = "" Then response.redirect("error.aspx?errmess=" & Server.UrlEncode(errmess))
    End Sub

End Class
