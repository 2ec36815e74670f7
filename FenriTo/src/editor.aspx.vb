Imports System.Resources
Imports System.Globalization

Public Class editor
    Inherits System.Web.UI.Page

    Public rm as ResourceManager
    Public rs as ResourceSet
    Public _st As String
    Private license As System.ComponentModel.License = Nothing

    Sub New()
        ' The resource manager reads file-based resources named language from the lang folder one
        ' level above this page, and Nothing selects the default ResourceSet type.
        rm = ResourceManager.CreateFileBasedResourceManager("language", Server.MapPath("../lang"), nothing)
        ' The culture comes from the Lang app setting; the two True flags load the set if it is
        ' not yet cached and fall back to parent cultures.
        rs = rm.GetResourceSet( New CultureInfo(Configuration.ConfigurationSettings.AppSettings("Lang")),true,true)
        license = System.ComponentModel.LicenseManager.Validate(GetType(editor), Me)
    End Sub

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not license Is Nothing Then
            license.Dispose()
            license = Nothing
        End If
    End Sub

    sub Page_Load(sender as Object, e as EventArgs)
        ' _st keeps the raw str_css query value; Session box is only replaced when the request
        ' carries a box value, so an earlier one survives.
        _st = Request.QueryString.Item("str_css")
        if Request("box") <> Nothing then
            Session("box") = Request("box")
        end if
    end sub

    
    '------- Error Handler -------
    Sub Page_Error(Source As Object, E As EventArgs)
        Dim errmess As String
        ' Line breaks become spaces so the whole exception text fits into one URL-encoded errmess
        ' query value.
        errmess = Replace(Server.GetLastError.ToString, Environment.NewLine, " ")
        response.redirect("error.aspx?errmess=" & Server.UrlEncode(errmess))
    End Sub

End Class
