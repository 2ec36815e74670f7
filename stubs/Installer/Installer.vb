' Stand-in for the designer's installer programs UTM.exe and UTM_Update.exe, which are not in the
' project. The panel starts them through Shell; this one only shows under which name it was started.
Module Installer
    Sub Main()
        Dim name As String = IO.Path.GetFileName(Environment.GetCommandLineArgs()(0))
        MessageBox.Show(name & " was started.", name)
    End Sub
End Module
