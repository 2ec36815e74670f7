''' <summary>
''' Serves a JavaScript resource embedded in this assembly, chosen by the query string, with every
''' #MENU# in it replaced by the menu name. Page_Load reads m_script and men_name, MServer finds the
''' script in a sorted list of resource names kept in application state, and
''' WriteResourceToOutputStream sends the text with public caching and ends the response.
''' Construction validates a license, and Dispose releases it.
''' </summary>
<System.ComponentModel.LicenseProviderAttribute(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class ResServer
Inherits System.Web.UI.Page

    Private cs As System.ComponentModel.License = Nothing

    Public Sub New()
        cs = System.ComponentModel.LicenseManager.Validate(GetType(ResServer), Me)
    End Sub


    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not cs Is Nothing Then
            cs.Dispose()
            cs = Nothing
        End If

    End Sub

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The work runs on a second instance that the Finally disposes, so its license is released
        ' even when MServer throws.
        Dim Rs As New ResServer()
        Try
            ' Nothing is served unless both m_script and men_name are non-empty.
            If (Not Request.QueryString("m_script") = "" And Not Request.QueryString("men_name") = "") Then
                Rs.MServer(Request.QueryString("men_name"), Request.QueryString("m_script"))
            End If
        Finally
            Rs.Dispose()
        End Try
    End Sub

    Private Sub MServer(ByVal MenuName As String, ByVal m_script As String)
        Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim app As System.Web.HttpApplicationState = ctx.Application
        Dim resources As String() = app("UTMRServerAMJava")
        If resources Is Nothing Then
            resources = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames()
            ' The names are sorted with the same case-insensitive comparer that BinarySearch uses
            ' below, which the search needs; keeping the array in application state means this
            ' sort runs only when no array is stored yet.
            System.Array.Sort(resources, System.Collections.CaseInsensitiveComparer.Default)
            System.Web.HttpContext.Current.Application("UTMRServerAMJava") = resources
        End If
        If resources.Length > 0 Then
            Dim i As Integer = System.Array.BinarySearch(resources, m_script, System.Collections.CaseInsensitiveComparer.Default)
            ' BinarySearch gives a negative index when no name matches, so an unknown script
            ' raises an ArgumentException.
            If i > -1 Then
                WriteResourceToOutputStream(MenuName, resources(i), True)
            Else
                Throw New ArgumentException(String.Format("The '{0}' assembly does not contain a resource called '{1}'", "UTMResServer", m_script), m_script)
            End If
        Else
            Throw New ArgumentException(String.Format("The assembly '{0}' contains no resources", "UTMResServer"), "UTMResServer")
        End If
    End Sub

    Private Sub WriteResourceToOutputStream(ByVal MenuName As String, ByVal resourceName As String, ByVal bCacheable As Boolean)
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim reader As New System.IO.StreamReader(assembly.GetManifestResourceStream(resourceName))
        Dim allText As String = reader.ReadToEnd()
        reader.Close()
        ' the menu's name stands only in the script's strings, encoded as a string
        allText = Replace(allText, "#MENU#", System.Web.HttpUtility.JavaScriptStringEncode(MenuName))

        Dim response As System.Web.HttpResponse = System.Web.HttpContext.Current.Response

        If (bCacheable) Then
            ' Clients and proxies may keep the script for two hours from now.
            response.Cache.SetExpires(System.DateTime.Now.AddHours(2.0))
            response.Cache.SetCacheability(System.Web.HttpCacheability.Public)
        End If

        response.ContentType = "text/javascript"
        response.Write(allText)

        ' Make sure the response ends now.
        response.Flush()
        ' End stops the page here, so nothing more is written after the script.
        response.End()
    End Sub

End Class
