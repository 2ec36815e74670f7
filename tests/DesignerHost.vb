' The designer's site in the host that serves it here: FenriTo/start lays it out and starts
' fastcgi-mono-server4 and nginx on loopback. Licensed: that site's bin/ also holds the test-only
' assembly tests/TestLicence, which installs a trial licence at application start. Started once
' for every test class in the collection "Designer" and stopped after them.
Public Class DesignerHost
    Implements IDisposable

    Public Const Port As Integer = 18080
    Public Const UnlicensedPort As Integer = 18081
    Private Shared ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Private unlicensedRunning As Boolean

    Public Sub New()
        SqlStandIn.Start()
        Start(Port.ToString(), IO.Path.Combine(Root, "tests/TestLicence/bin/Debug/net48/TestLicence.dll"))
    End Sub

    ''' <summary>A second site as shipped, without the licence; started on first use.</summary>
    Public Function Unlicensed() As Integer
        If Not unlicensedRunning Then Start(UnlicensedPort.ToString())
        unlicensedRunning = True
        Return UnlicensedPort
    End Function

    ''' <summary>The running licensed site's folder (web.config, designer/, bin/).</summary>
    Public ReadOnly Property Folder As String
        Get
            Return "/tmp/fenrito-" & Port
        End Get
    End Property

    Private Shared Sub Start(ParamArray args As String())
        Dim p As Diagnostics.Process = Diagnostics.Process.Start("sh", IO.Path.Combine(Root, "FenriTo/start") & " " & String.Join(" ", args))
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New InvalidOperationException("FenriTo/start " & String.Join(" ", args) & " failed")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Start("stop", Port.ToString())
        If unlicensedRunning Then Start("stop", UnlicensedPort.ToString())
    End Sub
End Class

<CollectionDefinition("Designer")>
Public Class DesignerCollection
    Implements ICollectionFixture(Of DesignerHost)
End Class

' A browser on one site: keeps its cookies, follows redirects, posts a page back with its hidden
' fields (view state, event validation).
Public Class Browser
    Private ReadOnly site As Uri
    Public ReadOnly Cookies As New Net.CookieContainer
    Public UserAgent As String = "Mozilla/5.0 (X11; Linux x86_64; rv:120.0) Gecko/20100101 Firefox/120.0"
    Public Address As Uri
    Public Page As String

    Public Sub New(Optional ByVal port As Integer = DesignerHost.Port)
        site = New Uri("http://127.0.0.1:" & port & "/")
    End Sub

    ''' <summary>GET of a path under the site's root, e.g. "designer/default.aspx".</summary>
    Public Function [Get](ByVal path As String) As String
        Return Send(New Uri(site, path), Nothing)
    End Function

    ''' <summary>Posts the last page back to its address: its hidden fields, then the name/value pairs given.</summary>
    Public Function Post(ParamArray fields As String()) As String
        Dim form As New Specialized.NameValueCollection
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Page, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            form(m.Groups(1).Value) = Net.WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Dim body As New Text.StringBuilder
        For Each key As String In form.AllKeys
            body.Append(key).Append("=").Append(Uri.EscapeDataString(form(key))).Append("&")
        Next
        Return Send(Address, body.ToString())
    End Function

    Public Function Cookie(ByVal name As String) As String
        Dim c As Net.Cookie = Cookies.GetCookies(site)(name)
        Return If(c Is Nothing, Nothing, c.Value)
    End Function

    ''' <summary>Logs in on the menu frame's login page.</summary>
    Public Function LogIn(Optional ByVal user As String = "admin", Optional ByVal password As String = "admin") As String
        [Get]("designer/start_menu.aspx")
        Return Post("UserName", user, "UserPass", password, "Login", "Login")
    End Function

    Private Function Send(ByVal uri As Uri, ByVal body As String, Optional ByVal again As Boolean = True) As String
        Dim request As Net.HttpWebRequest = CType(Net.WebRequest.Create(uri), Net.HttpWebRequest)
        request.Timeout = 20000
        request.CookieContainer = Cookies
        request.UserAgent = UserAgent
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
            Using s As IO.Stream = request.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim response As Net.HttpWebResponse
        Try
            response = CType(request.GetResponse(), Net.HttpWebResponse)
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, Net.HttpWebResponse)
        Catch ex As Net.WebException When ex.Status = Net.WebExceptionStatus.Timeout AndAlso again
            ' The host can leave a request unanswered that comes while it restarts the application
            ' (after a web.config save): send it once more.
            Return Send(uri, body, False)
        End Try
        Using reader As New IO.StreamReader(response.GetResponseStream())
            Address = response.ResponseUri
            Page = reader.ReadToEnd()
        End Using
        response.Close()
        Return Page
    End Function
End Class
