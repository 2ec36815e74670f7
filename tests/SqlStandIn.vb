' The SQL Server stand-in (stubs/SqlServer, built by Tests.vbproj) for tests that need a database:
' SqlStandIn.Start() starts it once per test run on a fresh database (its menus.db is deleted, so
' the stand-in builds it again from menus.sql) and returns the connection string; the stand-in
' stops when the test run ends. Test classes that use it, or that remove the licence they install,
' join the collection "SqlStandIn", whose tests run alone, after the others (so a licence a test
' installs or removes touches no other).
<CollectionDefinition("SqlStandIn", DisableParallelization:=True)>
Public Class SqlStandIn

    Private Shared conn As String

    Public Shared Function Start() As String
        SyncLock GetType(SqlStandIn)
            If conn Is Nothing Then
                Dim dir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/SqlServer/bin/Debug/net48"))
                IO.File.Delete(IO.Path.Combine(dir, "menus.db"))
                Dim server As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & IO.Path.Combine(dir, "SqlServer.exe") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = dir})
                AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() If Not server.HasExited Then server.Kill()
                AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() If Not server.HasExited Then server.Kill()
                ' The stand-in writes one line once it listens; it ends at once when it cannot.
                If server.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("The SQL Server stand-in did not start (is port 14330 in use?).")
                conn = "Data Source=127.0.0.1,14330;Initial Catalog=menus;User ID=sa;Password=standin"
            End If
            Return conn
        End SyncLock
    End Function

    ' Runs a statement on the stand-in; the rows come back as "a|b,c|d".
    Public Shared Function Query(ByVal sql As String) As String
        Dim table As New Data.DataTable()
        Call New Data.SqlClient.SqlDataAdapter(sql, Start()).Fill(table)
        Return String.Join(",", Array.ConvertAll(table.Select(), Function(r) String.Join("|", r.ItemArray)))
    End Function

    ' A copy of menus.sql's sample menu (its table and its row in basics) under another name.
    ' Its m_id and keys: 1 '1', 2 '2', 3 '2_1', 4 '2_2', 5 '3', 6 '3_1'.
    Public Shared Sub CopySample(ByVal name As String)
        Dim schema As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../FenriTo/db/menus.sql"))
        For Each statement As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(schema, "(CREATE TABLE samplemenu|INSERT INTO) .*?\);", Text.RegularExpressions.RegexOptions.Singleline)
            Query(statement.Value.Replace("samplemenu", name))
        Next
    End Sub

End Class
