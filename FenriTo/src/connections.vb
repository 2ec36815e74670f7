Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.ComponentModel

<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class connections : Inherits Page
    ''' <summary>
    ''' Holds the license granted by LicenseManager.Validate at the end of the constructor; Dispose
    ''' releases it and sets it to Nothing so a second Dispose skips it.
    ''' </summary>
    Private appLicense As License = Nothing
    Private crypto As Encryptor = New Encryptor()
    ''' <summary>
    ''' Encrypted value that AccChk decrypts and looks for in the request URL.
    ''' </summary>
    Private Daemon1 As String
    Private Daemon2 As String
    Private NoDDAddress As String
    Private licenseValid As Boolean
    ''' <summary>
    ''' True/False Infostring Licensevalidation
    ''' </summary>
    Public sgo As Boolean

    ''' <summary>
    ''' Global Oledb Connectionstring
    ''' </summary>
    Public OleConn As String
    ''' <summary>
    ''' Global SQL Connectionstring
    ''' </summary>
    Public SqlConn As String

    ''' <summary>
    ''' Global Remote Oledb Connectionstring
    ''' </summary>
    Public ROleConn As String
    ''' <summary>
    ''' Global Remote SQL Connectionstring
    ''' </summary>
    Public RSqlConn As String

    ''' <summary>
    ''' Disposes the page first, then the license object if one was granted.
    ''' </summary>
    Public Sub Dispose()
        MyBase.Dispose()
        If Not appLicense Is Nothing Then
            appLicense.Dispose()
            appLicense = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Licensevalidation
    ''' </summary>
    Private Function AccChk(ByVal LicenseStatus As String, ByVal Deamon1 As String, ByVal Daemon2 As String) As Boolean
        ' InStr returns a 1-based position or 0 when not found, so either decrypted value
        ' appearing anywhere in the URL returns True; for example, a match only on the second
        ' value gives 0 here and a position of at least 1 below.
        If InStr(LicenseStatus.ToString, crypto.Decrypt(Deamon1)) >= 1 Then
            Return True
        ElseIf InStr(LicenseStatus.ToString, crypto.Decrypt(Daemon2)) >= 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Picks the local OleDb setting when sgo is True, otherwise the remote one.
    ''' </summary>
    Private Function AccOleCheck() As String
        If sgo Then
            Return System.Configuration.ConfigurationSettings.AppSettings("OleDbConn").ToString
        Else
            Return System.Configuration.ConfigurationSettings.AppSettings("Remote-OleDbConn").ToString
        End If
    End Function

    Private Function AccSqlCheck() As String
        If sgo Then
            Return System.Configuration.ConfigurationSettings.AppSettings("SqlConn").ToString
        Else
            Return System.Configuration.ConfigurationSettings.AppSettings("Remote-SqlConn").ToString
        End If
    End Function

    Public Sub New()
        Daemon1 = "hhLpzCDGg8uCdpk/5pB/Vifrh8/Tg4on"
        Daemon2 = "c1oXP9BvZ2mciqqLgF7+eQ=="
        NoDDAddress = System.Web.HttpContext.Current.Request.Url.AbsoluteUri.ToString()
        ' The absolute URL of the current request decides whether the local or remote connection
        ' strings are used.
        licenseValid = AccChk(NoDDAddress.ToString, Daemon1.ToString, Daemon2.ToString)
        ' Must be set before the next two calls, which read sgo; when False, OleConn equals
        ' ROleConn and SqlConn equals RSqlConn.
        sgo = licenseValid
        OleConn = AccOleCheck()
        SqlConn = AccSqlCheck()
        ROleConn = System.Configuration.ConfigurationSettings.AppSettings("Remote-OleDbConn").ToString
        RSqlConn = System.Configuration.ConfigurationSettings.AppSettings("Remote-SqlConn").ToString
        ' Runs last, so the connection fields are already filled if validation throws a
        ' LicenseException.
        appLicense = LicenseManager.Validate(GetType(connections), Me)
    End Sub
End Class
