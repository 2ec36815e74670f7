Imports System.IO

Public Class lic_data
    Inherits System.Web.UI.Page

    Public lbllocal As System.Web.UI.WebControls.Label
    Public lblremote As System.Web.UI.WebControls.Label
    Public startph As System.Web.UI.WebControls.PlaceHolder
    Public licph As System.Web.UI.WebControls.PlaceHolder
    Public webconfig As System.Web.UI.WebControls.TextBox
    Public ConfigSave As System.Web.UI.WebControls.LinkButton
    Public Res As New FenriTo.resource
    Public rs As Resources.ResourceSet = Res.rs
    Private license As System.ComponentModel.License = Nothing

    Public Sub New()
        license = System.ComponentModel.LicenseManager.Validate(GetType(lic_data), Me)
    End Sub

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not license Is Nothing Then
            license.Dispose()
            license = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Action picks the view: config shows web.config to a logged-in user, and lic shows licence
    ''' data from both assemblies. Any other value leaves placeholder visibility unchanged.
    ''' </summary>
    Sub Page_Load(sender As Object, e As EventArgs)

        Select Case Request("action")
            Case "config"
                ' Without a valid login cookie the request redirects to err.aspx, which ends it
                ' before web.config is read.
                If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then Response.Redirect("err.aspx")
                ' The file is only loaded on the first request, so a postback keeps the text being
                ' edited.
                if Not (Page.IsPostBack) then
                    CurWebConfig()
                    licph.Visible = false
                    startph.Visible = true
                end if
                
            Case "lic"
                Dim clickl As New CalveTra.C_Activation
                lblremote.Text = "<strong>CalveTra.DLL " & rs.GetString("19-licdata") & ":</strong> <br><br>" & clickl.SetLicData
                Dim click As New C_Activation
                lbllocal.Text = "<strong>FenriTo.DLL " & rs.GetString("19-licdata") & ":</strong> <br><br>" & click.SetLicData
                licph.Visible = true
                startph.Visible = False
        End Select

        ConfigSave.Text = rs.GetString("19-butt")
    End Sub


    Sub Page_Error(Source As Object, E As EventArgs)
        Dim errmess As String
        errmess = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        response.redirect("error.aspx?errmess=" & Server.UrlEncode(errmess))
    End Sub

    ''' <summary>
    ''' Loads the whole web.config, one folder above this page, into the text box.
    ''' </summary>
    Private Sub CurWebConfig()
        Dim sr As StreamReader = File.OpenText(Server.MapPath("../web.config"))

        webconfig.Text = sr.ReadToEnd()
        sr.Close()
    End Sub

    Sub ConfigSave_Click (sender As Object, e As EventArgs)
        ' The login check is repeated because this event runs on any postback, whatever the action
        ' value.
        If Not LoginMark.IsValid(Request.Cookies("utmlogin_ok")) Then Response.Redirect("err.aspx")
        ' CreateText overwrites web.config with the box contents, and the file is read back
        ' afterwards so the box shows what was saved.
        dim writer as StreamWriter = File.CreateText(Server.MapPath("../web.config"))
        writer.WriteLine(webconfig.Text)
        writer.Close
        licph.Visible = false
        startph.Visible = true

        CurWebConfig()
    End Sub

End Class
