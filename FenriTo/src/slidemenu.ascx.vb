Option Strict Off
Option Explicit On 

Imports Xheo.Licensing
Imports System.Resources
Imports CalveTra

''' <summary>
''' LicenseManager.Validate in the constructor uses ExtendedLicenseProvider for this control because
''' of this attribute.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(ExtendedLicenseProvider))> _
Public Class slidemenu
    Inherits System.Web.UI.UserControl

    Public Res As New FenriTo.resource
    Public rs As Resources.ResourceSet = Res.rs
    Public edit_menu As System.Web.UI.WebControls.HyperLink
    Public edit_basics As System.Web.UI.WebControls.HyperLink
    Public copy_menu As System.Web.UI.WebControls.HyperLink
    Public ref_cache As System.Web.UI.WebControls.HyperLink
    Public write_control As System.Web.UI.WebControls.HyperLink
    Public write_java As System.Web.UI.WebControls.HyperLink
    Public show_control As System.Web.UI.WebControls.HyperLink
    Public open_css As System.Web.UI.WebControls.HyperLink
    Public open_image As System.Web.UI.WebControls.HyperLink
    Public new_menu As System.Web.UI.WebControls.HyperLink
    Public open_menu As System.Web.UI.WebControls.HyperLink
    Public open_basics As System.Web.UI.WebControls.HyperLink
    Public web_config As System.Web.UI.WebControls.HyperLink
    Public check_license As System.Web.UI.WebControls.HyperLink
    Public open_help As System.Web.UI.WebControls.HyperLink
    Public open_quick As System.Web.UI.WebControls.HyperLink
    Public open_meldenor As System.Web.UI.WebControls.HyperLink
    Private license As System.ComponentModel.License = Nothing

    Public Sub New()
        ' The license is kept so that checklic can report it and Dispose can release it.
        license = System.ComponentModel.LicenseManager.Validate(GetType(slidemenu), Me)
    End Sub

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not license Is Nothing Then
            license.Dispose()
            license = Nothing
        End If
    End Sub

    sub Page_Load(sender as Object, e as EventArgs)
        ' noTable is True when no table is chosen; with Option Strict Off it is held as Object and
        ' the Or below is late-bound.
        Dim noTable As Object = (Session("table") Is Nothing)    
   
        ' With no table or the basics table selected, the links that act on a chosen menu table
        ' are disabled. The new, open, config, license and help links stay usable.
        If noTable Or ((Session ("table") = "basics")) Then
            edit_menu.Enabled = False
            copy_menu.Enabled = False
            edit_basics.Enabled = False
            ref_cache.Enabled = False
            write_control.Enabled = False
            write_java.Enabled = False
            show_control.Enabled = False
            open_css.Enabled = False
            open_image.Enabled = False
        End If

        ' Every caption comes from the language resource set, using keys prefixed with 1-.
        edit_menu.Text= rs.GetString ("1-edit_menu")
        edit_basics.Text = rs.GetString ("1-edit_basics")
        copy_menu.Text= rs.GetString ("1-copy_menu")
        ref_cache.Text= rs.GetString ("1-ref_cache")
        write_control.Text = rs.GetString ("1-write_control")
        write_java.Text = rs.GetString("1-write_java")
        show_control.Text = rs.GetString("1-show_control")
        open_css.Text = rs.GetString("1-open_css")
        open_image.Text = rs.GetString("1-open_image")
        new_menu.Text= rs.GetString ("1-new_menu")
        open_menu.Text = rs.GetString ("1-open_menu")
        open_basics.Text = rs.GetString("1-open_basics")
        web_config.Text = rs.GetString ("1-web_config")
        check_license.Text = rs.GetString("1-check_license")
        open_help.Text= rs.GetString ("1-open_help")
        open_quick.Text= rs.GetString ("1-open_quick")
        open_meldenor.Text = rs.GetString("1-open_meldenor")
        ' Session table and basics are concatenated unencoded; when a value is missing the URL
        ' ends with an empty parameter.
        show_control.navigateUrl = "../show_ascx.aspx?ascx=" & Session ("table")
        edit_basics.NavigateUrl = "../basics_select.aspx?basicid=" & Session ("basics") & "&table=" & _
        Session("table") & "&goback=no"
        edit_menu.navigateUrl = "../db_schema.aspx?sess=" & Session ("table")
    End Sub

    ''' <summary>
    ''' Returns True only while the license from the constructor is held, that is, before Dispose
    ''' clears it.
    ''' </summary>
    Function checklic() As Boolean
        If Not license Is Nothing Then
            checklic = True
            Exit Function
        End If
        checklic = False
    End Function
End Class
