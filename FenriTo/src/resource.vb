Imports Microsoft.VisualBasic
Imports System.Globalization
Imports System.ComponentModel
Imports System.Configuration
Imports System.Web.UI
Imports System.Resources

Public Class resource : Inherits Page
    Private appLicense As License = Nothing
    Public rm As ResourceManager
    Public rs As ResourceSet
    Public Sub New()
        ' Looks for "language" resource files in the "lang" folder under the application's mapped
        ' path.
        rm = ResourceManager.CreateFileBasedResourceManager("language", Server.MapPath("lang"), Nothing)
        ' The culture comes from the "Lang" app setting; the last True lets lookup fall back to
        ' parent cultures.
        rs = rm.GetResourceSet(New CultureInfo(ConfigurationSettings.AppSettings("Lang")), True, True)
        ' Throws a LicenseException if no valid license is granted for this type.
        appLicense = LicenseManager.Validate(GetType(resource), Me)
    End Sub
    Public Sub Dispose()
        MyBase.Dispose()
        If Not appLicense Is Nothing Then
            appLicense.Dispose()
            appLicense = Nothing
        End If
    End Sub
End Class
