Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web
Imports System.Resources

Imports Xheo.Licensing
Imports System.Management
<LicenseProvider(GetType(ExtendedLicenseProvider))> Public Class C_Activation
    Inherits System.Web.UI.Page

    Private bOk As Boolean = True               'Флаг прохождения проверки лиц
    Private bTrial As Boolean = False           'Флаг прохождения проверки триальной
    Private strSerial As String                 'To get serial number of current license
    Public Res As resource                      'Для возврата ресурса, читающего локализованные строки
    Public rs As ResourceSet                    'Для доступа к строкам по ключу

    'Creates an instance of the license
    Private lic As License = Nothing


    'Constructor
    Public Sub New()

        MyBase.New()
        Res = New resource                      'Создание объекта типа resource
        rs = Res.rs                             'Присвоение значения текущего ресурса полю rs

        ' Validate throws when no licence can be granted, so the page cannot be built without one.
        ' Every later DirectCast assumes this provider returns an ExtendedLicense.
        lic = LicenseManager.Validate(GetType(C_Activation), Me)
    End Sub


    'Must call Dispose to free license handle
    Public Shadows Sub Dispose()
        ' Shadows hides the base Dispose, so this runs only when called through a C_Activation
        ' reference.
        MyBase.Dispose()
        If (Not lic Is Nothing) Then
            lic.Dispose()
            lic = Nothing
        End If
    End Sub


    Public Function C_Activate()
        Return Activate()
    End Function
    Public Function C_Serial()
        Return Serial()
    End Function
    Public Function C_Expire()
        Return Expire()
    End Function


    'check is license for trial or permanent (to display it value on License Properties page)
    Private Function Activate()
        ' Trial licences report False and all others report True, since bOk and bTrial are only
        ' set at declaration.
        If DirectCast(lic, Xheo.Licensing.ExtendedLicense).IsTrial Then
            Return bTrial
        End If
        Return bOk
    End Function

    'get serial number of the license (to display it value on License Properties page)
    Private Function Serial()
        strSerial = DirectCast(lic, Xheo.Licensing.ExtendedLicense).SerialNumber
        Return strSerial
    End Function

    'calculate days remaining
    Private Function Expire()
        Dim CurrDate As DateTime
        CurrDate = Date.Now

        'Check if it is trial license
        Dim limit As TrialLimit = DirectCast(lic, ExtendedLicense).GetTrialLimit()
        ' No trial limit means no expiry, so Nothing is returned instead of a day count.
        If limit Is Nothing Then Return Nothing
        ' DateDiff counts calendar-day boundaries, so 23:00 today to 01:00 the day after tomorrow
        ' gives 2. Past the end date the number goes negative.
        Return DateDiff("d", CurrDate, limit.Ends).ToString() & " Days left"

    End Function

    'Function to get licensee data
    Function SetLicData()
        Dim strLicData As String

        ' Each part below is added only when the licence carries it, so an absent part leaves no
        ' line.
        With DirectCast(lic, Xheo.Licensing.ExtendedLicense)

            strLicData = ""

            'If trial add days remaining
            If .IsTrial Then
                strLicData = strLicData + rs.GetString("19-lic_trial") + ": " + Expire() + "<br><br>"
            End If

            'Serial number of the license
            strSerial = DirectCast(lic, Xheo.Licensing.ExtendedLicense).SerialNumber
            strLicData = strLicData + rs.GetString("19-lic_ser") + ": " + strSerial + "<br>"

            'Licensee name
            Dim User As String = DirectCast(lic, Xheo.Licensing.ExtendedLicense).User
            If Not User Is Nothing Then strLicData = strLicData + rs.GetString("19-lic_name") + ": " + User + "<br>"

            'записываем организацию лицензиата
            Dim Organization As String = DirectCast(lic, Xheo.Licensing.ExtendedLicense).Organization
            If Not Organization Is Nothing Then strLicData = strLicData + rs.GetString("19-lic_org") + ": " + Organization + "<br>"

            'Machine name for whom the license is issued
            Dim mc As Xheo.Licensing.MachineLimit = DirectCast((DirectCast(Me.lic, Xheo.Licensing.ExtendedLicense)).GetLimit(GetType(Xheo.Licensing.MachineLimit)), Xheo.Licensing.MachineLimit)
            If Not mc Is Nothing Then
                Dim MachineName As String = mc.MachineName.ToString()
                strLicData = strLicData + rs.GetString("19-lic_machine") + ": " + MachineName + "<BR>"
            End If

            'Domain name for whom the license is issued
            Dim dm As Xheo.Licensing.DomainLimit = DirectCast((DirectCast(Me.lic, Xheo.Licensing.ExtendedLicense)).GetLimit(GetType(Xheo.Licensing.DomainLimit)), Xheo.Licensing.DomainLimit)
            If Not dm Is Nothing Then
                ' Only the first listed domain is shown, and any further domains are left out.
                Dim DomainName As String = dm.Domains(0).ToString()
                strLicData = strLicData + rs.GetString("19-lic_domain") + ":" + DomainName + "<BR>"
            End If

            'Ip address for whom the license is issued
            Dim ipa As Xheo.Licensing.IPLimit = DirectCast((DirectCast(Me.lic, Xheo.Licensing.ExtendedLicense)).GetLimit(GetType(Xheo.Licensing.IPLimit)), Xheo.Licensing.IPLimit)
            If Not ipa Is Nothing Then
                ' Only the start address of the first IP range is shown.
                Dim ip As String = ipa.Ranges(0).First.ToString()
                strLicData = strLicData + rs.GetString("19-lic_ip") + ": " + ip
            End If
        End With
        Return strLicData.ToString()
    End Function


End Class
