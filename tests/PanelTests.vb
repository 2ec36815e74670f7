Imports www.brinevan.com

' Tests that change the process's working folder, as the panel's start and Shell use it, run alone.
<CollectionDefinition("Working folder", DisableParallelization:=True)>
Public Class WorkingFolderCollection
End Class

' The panel as its Main builds it: New panel(), shown so that its Load runs.
<Collection("Working folder")>
Public Class PanelTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for every test, so each test gets a newly built panel.
    ''' </summary>
    Private ReadOnly form As New panel()

    Public Sub New()
        ' Show runs Load; DoEvents then handles the pending messages, so Load's effects are in
        ' place before any assertion.
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Skipped when the test itself closed the form.
        If Not form.IsDisposed Then form.Close()
    End Sub

    Private Function Find(ByVal name As String) As Control
        ' Searches all nested controls; if the name is missing, index 0 throws, so a renamed
        ' control fails the test at once.
        Return form.Controls.Find(name, True)(0)
    End Function

    Private Function Tree() As TreeView
        Return CType(Find("TreeView1"), TreeView)
    End Function

    ''' <summary>
    ''' The pages on the right side of the panel; the tests expect exactly one of them to be visible
    ''' at a time.
    ''' </summary>
    Private Shared ReadOnly Pages As String() = {"BasicGB", "InstallNew", "InstallUpdate", "FuncApp", "FuncRights", "FuncConfig", "HelpMX", "HelpVS", "HelpDB", "HelpVersion", "VersionCheck"}

    Private Function Showing() As String()
        ' Returns the visible pages in the order of Pages.
        Return Array.FindAll(Pages, Function(p) Find(p).Visible)
    End Function

    ''' <summary>
    ''' Looks at the roots and their direct children only, and returns Nothing when no node has the
    ''' text.
    ''' </summary>
    Private Function Node(ByVal text As String) As TreeNode
        For Each parent As TreeNode In Tree().Nodes
            If parent.Text = text Then Return parent
            For Each child As TreeNode In parent.Nodes
                If child.Text = text Then Return child
            Next
        Next
        Return Nothing
    End Function

    Friend Shared Sub ClickOn(ByVal c As Control)
        ' Calls the protected OnClick through reflection, which raises Click on controls such as
        ' PictureBox that have no PerformClick; it is shared so other test classes can use it.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, New Object() {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub StartsOnTheOverviewWithComputerNameAndTreeExpanded()
        Assert.Equal({"BasicGB"}, Showing())
        Assert.Equal("Control Panel Übersicht", Find("BasicGB").Text)
        Assert.Equal("NetBios: " & SystemInformation.ComputerName, Find("TextBox1").Text)
        ' The tree starts expanded, so all the leaves can be selected at once.
        Assert.True(Node("Quick Hilfe").IsExpanded)
    End Sub

    <Theory>
    <InlineData("Neu Installation", "InstallNew")>
    <InlineData("Update Installation", "InstallUpdate")>
    <InlineData("Applikation im IIS", "FuncApp")>
    <InlineData("Rechte für ASPNET", "FuncRights")>
    <InlineData("UTM/web.config", "FuncConfig")>
    <InlineData("Dreamweaver MX", "HelpMX")>
    <InlineData("Visual Studio .NET", "HelpVS")>
    <InlineData("SQL Server Installieren", "HelpDB")>
    <InlineData("Versionen", "HelpVersion")>
    <InlineData("Version checken", "VersionCheck")>
    Public Sub EachLeafShowsItsPageAlone(ByVal leaf As String, ByVal page As String)
        ' Selecting a leaf shows its page alone; selecting the parent afterwards keeps that page
        ' showing.
        Tree().SelectedNode = Node(leaf)
        Assert.Equal({page}, Showing())
        Tree().SelectedNode = Node("Quick Hilfe")
        Assert.Equal({page}, Showing())
    End Sub

    <Fact>
    Public Sub RefreshPictureCollapsesTreeAndReturnsToOverview()
        Tree().SelectedNode = Node("Version checken")
        ' The picture resets the panel: back to the overview, with the tree collapsed.
        ClickOn(Find("PictureBox8"))
        Assert.Equal({"BasicGB"}, Showing())
        Assert.False(Node("Quick Hilfe").IsExpanded)
    End Sub

    <Fact>
    Public Sub CloseButtonClosesTheWindow()
        CType(Find("Button1"), Button).PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Theory>
    <InlineData("Neu Installation", "Button2", "UTM.exe")>
    <InlineData("Update Installation", "Button6", "UTM_Update.exe")>
    Public Sub InstallerButtonsStartTheirProgram(ByVal leaf As String, ByVal button As String, ByVal program As String)
        ' The working folder is kept here and put back in Finally, even when the click throws.
        Dim start As String = IO.Directory.GetCurrentDirectory()
        ' Shell finds the installer in the panel's folder, where the panel is started.
        IO.Directory.SetCurrentDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../wwwbrinevancom/src/bin/Debug/net48"))
        Try
            Tree().SelectedNode = Node(leaf)
            CType(Find(button), Button).PerformClick()
        Finally
            IO.Directory.SetCurrentDirectory(start)
        End Try
        Dim started As Diagnostics.Process = Nothing
        For i As Integer = 1 To 50
            ' Looks for the started installer by its command line under /proc, up to 50 times at
            ' 100 ms (about five seconds), and then kills it so it does not outlive the test.
            started = Array.Find(Diagnostics.Process.GetProcesses(), Function(p) IO.File.Exists("/proc/" & p.Id & "/cmdline") AndAlso IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(program))
            If started IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.NotNull(started)
        started.Kill()
    End Sub

    <Fact>
    Public Sub CheckVersReturnsTheFenriToAssemblyVersion()
        ' CheckVers reports the version of its own assembly, as a string.
        Assert.Equal(GetType(FenriTo.CheckVers).Assembly.GetName().Version.ToString(), New FenriTo.CheckVers().Version())
    End Sub
End Class

' The install pages: their save dialog keeps the marker name, and the user chooses a folder.
<Collection("Working folder")>
Public Class PanelInstallTests
    Implements IDisposable

    ''' <summary>
    ''' Taken before the constructor changes the working folder, so that Dispose can return to it.
    ''' </summary>
    Private ReadOnly start As String = IO.Directory.GetCurrentDirectory()
    ''' <summary>
    ''' A unique folder for each test, so parallel or leftover runs cannot share files.
    ''' </summary>
    Private ReadOnly root As String = IO.Path.Combine(IO.Path.GetTempPath(), "panel-install-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly form As panel

    Public Sub New()
        ' setup holds the new files, including one (readme.txt) that must not be copied; site/bin
        ' holds an old Menu.dll that a correct copy overwrites.
        IO.Directory.CreateDirectory(root & "/setup")
        IO.Directory.CreateDirectory(root & "/site/bin")
        IO.File.WriteAllText(root & "/setup/Menu.dll", "new")
        IO.File.WriteAllText(root & "/setup/Menu.LIC", "lic")
        IO.File.WriteAllText(root & "/setup/readme.txt", "txt")
        IO.File.WriteAllText(root & "/site/bin/Menu.dll", "old")
        ' The panel is started in setup, which is the folder it copies from.
        IO.Directory.SetCurrentDirectory(root & "/setup")
        form = New panel()
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed and the folder put back before the temporary tree is deleted.
        form.Close()
        IO.Directory.SetCurrentDirectory(start)
        IO.Directory.Delete(root, True)
    End Sub

    ' What the page's save dialog hands on: the chosen folder and the name in its name box, '/'-separated on Mono.
    Private Sub Choose(ByVal paste As String, ByVal folder As String, ByVal name As String)
        ' Shows the page that owns the method, then calls the private handler with folder and name
        ' joined, for example root & "/site/bin/All Menu dll's & lic's".
        form.Controls.Find(If(paste = "PasteDll", "InstallNew", "InstallUpdate"), True)(0).Visible = True
        GetType(panel).GetMethod(paste, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, New Object() {root & folder & "/" & name})
    End Sub

    <Theory>
    <InlineData("PasteDll", "Label4")>
    <InlineData("PasteDll2", "Label4a")>
    Public Sub CopiesDllsAndLicencesIntoTheChosenBinFolder(ByVal paste As String, ByVal label As String)
        ' The marker name means "copy everything": both Menu files reach bin, readme.txt does not,
        ' and the message label stays hidden.
        Choose(paste, "/site/bin", "All Menu dll's & lic's")
        Assert.Equal("new", IO.File.ReadAllText(root & "/site/bin/Menu.dll"))
        Assert.Equal("lic", IO.File.ReadAllText(root & "/site/bin/Menu.LIC"))
        Assert.False(IO.File.Exists(root & "/site/bin/readme.txt"))
        Assert.False(form.Controls.Find(label, True)(0).Visible)
    End Sub

    <Theory>
    <InlineData("PasteDll", "Label4", "/site", "All Menu dll's & lic's", "Sie können nur in den \bin Ordner kopieren")>
    <InlineData("PasteDll", "Label4", "/site/bin", "Menu.dll", "Error: Sie haben eine Datei gewählt, wiederholen Sie den Vorgang")>
    <InlineData("PasteDll2", "Label4a", "/site", "All Menu dll's & lic's", "Sie können nur in den \bin Ordner kopieren")>
    <InlineData("PasteDll2", "Label4a", "/site/bin", "Menu.dll", "Error: Sie haben eine Datei gewählt, wiederholen Sie den Vorgang")>
    Public Sub RefusesAnotherFolderOrAFileName(ByVal paste As String, ByVal label As String, ByVal folder As String, ByVal name As String, ByVal message As String)
        ' In either refused case the old dll is left as it was, and the label shows why.
        Choose(paste, folder, name)
        Assert.Equal("old", IO.File.ReadAllText(root & "/site/bin/Menu.dll"))
        Assert.True(form.Controls.Find(label, True)(0).Visible)
        Assert.Equal(message, form.Controls.Find(label, True)(0).Text)
    End Sub
End Class

' The version check against the version service stand-in, which the designer's host serves; the
' panel's .config points Service1 at that host as its proxy, as the test does here.
<Collection("Designer")>
Public Class PanelVersionTests
    Implements IDisposable

    Private ReadOnly form As New panel()
    Private ReadOnly config As String

    Public Sub New(ByVal host As DesignerHost)
        config = host.Folder & "/webservice/web.config"
        ' Sets the proxy for the whole process, so Service1's requests reach the designer's host.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & DesignerHost.Port)
        form.Show()
        ' Shows the version page, as selecting its leaf would.
        form.Controls.Find("VersionCheck", True)(0).Visible = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
    End Sub

    Private Sub PointAtAndClick()
        Dim button As Control = form.Controls.Find("Button4", True)(0)
        ' Entering the button first shows the wait message; the check then runs on the click.
        GetType(Control).GetMethod("OnMouseEnter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, New Object() {EventArgs.Empty})
        Assert.Equal("Bitte warten Sie bis der Abgleich erfolgt ist!", form.Controls.Find("Label5", True)(0).Text)
        CType(button, Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ReportsTheCurrentOrANewVersionOrThatTheServiceIsOutOfReach()
        PointAtAndClick()
        Assert.Equal("Sie haben die aktuellste Version. Ein erneuter Download ist nicht nötig!", form.Controls.Find("Label5", True)(0).Text)
        Assert.False(form.Controls.Find("Button5", True)(0).Visible)
        Dim shipped As String = IO.File.ReadAllText(config)
        Try
            ' Only the version text in web.config is changed, so the service now knows of a newer
            ' version than 1.0.0.0.
            IO.File.WriteAllText(config, shipped.Replace("""1.0.0.0""", """99.0"""))
            ' The host restarts the service for its new web.config: ask the asynchronous pair until it has.
            Dim service As New Service1 With {.Timeout = 5000}, answer As String = Nothing
            ' Up to 30 tries at 500 ms, about 15 seconds; errors while the service restarts are
            ' ignored, and the loop stops at the first "True".
            For i As Integer = 1 To 30
                Try
                    answer = service.EndCheckVersion(service.BeginCheckVersion("1.0.0.0", Nothing, Nothing))
                    If answer = "True" Then Exit For
                Catch ex As Exception
                End Try
                Threading.Thread.Sleep(500)
            Next
            Assert.Equal("True", answer)
            ' With the newer version in place, the panel announces it and shows the download
            ' button.
            PointAtAndClick()
            Assert.StartsWith("Es ist eine neue Version verfügbar.", form.Controls.Find("Label5", True)(0).Text)
            Assert.True(form.Controls.Find("Button5", True)(0).Visible)
        Finally
            ' Restores the shipped web.config even when an assertion failed.
            IO.File.WriteAllText(config, shipped)
        End Try
        ' No service behind the proxy: the panel stays and says so, and offers no download.
        Dim proxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        ' Port 1, where the host does not listen, so the check cannot reach any service.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:1")
        Try
            PointAtAndClick()
            Assert.Equal("Ein Versionsabgleich ist derzeit nicht möglich! Bitte versuchen Sie es später wieder.", form.Controls.Find("Label5", True)(0).Text)
            Assert.False(form.Controls.Find("Button5", True)(0).Visible)
        Finally
            ' Puts the host's proxy back for the tests that follow.
            Net.WebRequest.DefaultWebProxy = proxy
        End Try
    End Sub
End Class
