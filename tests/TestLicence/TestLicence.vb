' Test-only: the tests' licensed site holds this assembly in its bin/. When that ASP.NET
' application starts, it installs a trial licence through the licence stand-in's test call.
<Assembly: System.Web.PreApplicationStartMethod(GetType(TestLicence.Installer), "Start")>

Public Class Installer

    Public Shared Sub Start()
        Dim lic As New ExtendedLicense With {.IsTrial = True, .SerialNumber = "TEST-4711", .User = "Test User", .Organization = "Test Org"}
        lic.Limits.Add(New TrialLimit With {.Ends = Date.Today.AddDays(30)})
        lic.Limits.Add(New MachineLimit With {.MachineName = "testmachine"})
        Dim domains As New DomainLimit
        domains.Domains.Add("localhost")
        lic.Limits.Add(domains)
        Dim ips As New IPLimit
        ips.Ranges.Add(New IPRange With {.First = Net.IPAddress.Loopback})
        lic.Limits.Add(ips)
        ExtendedLicenseProvider.InstallTestLicense(lic)
    End Sub

End Class
