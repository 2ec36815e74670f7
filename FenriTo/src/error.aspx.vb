Imports System.Web.Mail

Public Class err
    Inherits System.Web.UI.Page

    Public Res As New FenriTo.resource
    ''' <summary>
    ''' rs is copied from the shared resource object when the field initialisers run, before the
    ''' constructor body validates the license.
    ''' </summary>
    Public rs As Resources.ResourceSet = Res.rs
    Private license As System.ComponentModel.License = Nothing

    Public Sub New()
        license = System.ComponentModel.LicenseManager.Validate(GetType(err), Me)
    End Sub

    ''' <summary>
    ''' Releases the license from the constructor, then clears it so a second call skips that step.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not license Is Nothing Then
            license.Dispose()
            license = Nothing
        End If
    End Sub

    Sub Page_Load(sender As Object, e As EventArgs)

    End Sub


    '------- Error Handler -------
    Sub Page_Error(Source As Object, E As EventArgs)
        Dim errmess As String
        errmess = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        response.redirect("error.aspx?errmess=" & Server.UrlEncode(errmess))
    End Sub
End Class
