''' <summary>
''' Reports the product's license state to the pages. The constructor validates a license for the
''' type and keeps it. C_Activate tells a full license from a trial, C_Serial returns the serial
''' number, and SetLicData builds an HTML fragment describing the license. All of these read the one
''' license field, so they work only between construction and Dispose.
''' </summary>
<System.ComponentModel.LicenseProviderAttribute(GetType(Xheo.Licensing.ExtendedLicenseProvider))> _
Public Class C_Activation
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' C_Activate returns one of these two values: bUnregistered (False) for a trial, bRegistered
    ''' (True) otherwise.
    ''' </summary>
    Private bRegistered As Boolean = True
    Private bUnregistered As Boolean = False
    Private strSerial As String
    Private license As System.ComponentModel.License = Nothing

    Public Overloads Sub Dispose()
        MyBase.Dispose()
        If Not (license Is Nothing) Then
            license.Dispose()
            license = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Validate returns a license or throws, so an instance holds a license from construction until
    ''' Dispose.
    ''' </summary>
    Sub New()
        license = System.ComponentModel.LicenseManager.Validate(GetType(C_Activation), Me)
    End Sub
    Public Function C_Activate()
        Return G_Activate
    End Function
    Public Function C_Serial()
        Return G_Serial
    End Function
    Private Function G_Activate()
        Dim lic As Xheo.Licensing.ExtendedLicense
        lic = Me.license

        If lic.IsTrial Then
            Return bUnregistered
        Else
            Return bRegistered
        End If
    End Function
    Private Function G_Serial()
        Dim lic As Xheo.Licensing.ExtendedLicense
        lic = Me.license

        strSerial = lic.SerialNumber
        Return strSerial
    End Function
    ''' <summary>
    ''' Counts whole days from now until the trial limit ends, so an end ten days ahead gives "10
    ''' Days left"; with no trial limit the function falls through and returns Nothing.
    ''' </summary>
    Private Function GetlDays() As Object
        Dim thisDate As DateTime
        thisDate = System.DateTime.Now
        Dim lic As Xheo.Licensing.ExtendedLicense = Me.license
        Dim trialLimit As Xheo.Licensing.TrialLimit = lic.GetTrialLimit()
        Dim lcDays As String
        If Not (trialLimit Is Nothing) Then
            lcDays = DateDiff("d", thisDate, trialLimit.Ends).ToString()
            Return lcDays & " Days left"
        End If
    End Function
    ''' <summary>
    ''' Builds lines ending in &lt;br&gt;: a trial notice with the days left, the serial, then the
    ''' organization, user, licensed machine, first licensed domain and start of the first licensed
    ''' IP range, each added only when present. m_Text starts as Nothing, which both &amp; and +
    ''' treat as an empty string.
    ''' </summary>
    Public Function SetLicData()
        Dim lic As Xheo.Licensing.ExtendedLicense = Me.license
        Dim m_Text As String
        Dim sDomain As String
        If lic.IsTrial = True Then
            m_Text = m_Text + ("This is a unregistered trial version" & "<br>" & "License expiration: " & GetlDays() & "<br><br>")
        End If

        Dim sSerNr As String = lic.SerialNumber
        m_Text = m_Text & "Serialnumber: " & sSerNr & "<br>"

        Dim sCompany As String = lic.Organization
        If Not (sCompany Is Nothing) Then
            m_Text = m_Text & "Organization: " & sCompany & "<br>"
        End If

        Dim sName As String = lic.User
        If Not (sName Is Nothing) Then
            m_Text = m_Text & "Name: " & sName & "<br>"
        End If

        Dim machine As Xheo.Licensing.MachineLimit
        machine = lic.GetLimit(GetType(Xheo.Licensing.MachineLimit))

        If Not (machine Is Nothing) Then
            Dim ddLicMachineName As String = machine.MachineName.ToString
            m_Text = m_Text & "Licensed Computer: " & ddLicMachineName & "<BR>"

        End If
        Dim domains As Xheo.Licensing.DomainLimit
        domains = lic.GetLimit(GetType(Xheo.Licensing.DomainLimit))

        If Not (domains Is Nothing) Then
            ' Only the first domain is shown, and Domains(0) needs the limit to list at least one.
            sDomain = domains.Domains(0).ToString
            m_Text = m_Text & "Licensed Domain:" & sDomain & "<BR>"

        End If
        Dim ipLim As Xheo.Licensing.IPLimit = lic.GetLimit(GetType(Xheo.Licensing.IPLimit))
        Dim m_ServerIP As String
        If Not (ipLim Is Nothing) Then

            Dim addr As System.Net.IPAddress = ipLim.Ranges(0).First
            m_ServerIP = "Licensed Server IP: " & addr.ToString
            m_Text = m_Text & m_ServerIP
        End If

        Return m_Text

    End Function
End Class
