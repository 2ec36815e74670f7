' Hosts a Windows Forms help and setup window whose tree view on the left chooses which of several
' group boxes is shown on the right. The copy buttons ask for a target through a save dialog,
' check that it ends in a bin folder and copy every .dll and .lic file from the folder the program
' started in. That source folder is read from Label3, which panel_Load fills, so the copy routines
' depend on the load handler having run first. Other buttons and pictures open web pages or local
' tools through the shell, start companion programs, or ask a web service whether a newer version
' exists.
Imports System.IO
Public Class panel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Single-threaded apartment is needed for Windows Forms common dialogs such as the open and
    ''' save dialogs used below; Application.Run blocks until this form closes.
    ''' </summary>
    <System.STAThread()> Public Shared Sub Main()
        Application.Run(New panel())
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "Fenster"

    ''' <summary>
    ''' Label3 is both display and shared state: PasteDll and PasteDll2 build their source path from
    ''' its text, so changing the label changes which folder is copied from.
    ''' </summary>
    Private Sub panel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '//Laden des Programms
        BasicGB.Visible = True

        Me.Label3.Text = System.IO.Directory.GetCurrentDirectory()
        TextBox1.Text = "NetBios: " + System.Windows.Forms.SystemInformation.ComputerName
        Button1.Focus() '//Focus Setzen
        ' Expanding every node makes each leaf text that TreeView1_AfterSelect matches reachable
        ' without first opening its parent.
        TreeView1.ExpandAll() 'Alle aufklappen


    End Sub
    ''' <summary>
    ''' The selected node's text is matched exactly against the leaf captions; each matching case
    ''' shows one group box and hides all others, including the start box BasicGB. Text that matches
    ''' no case, such as a parent node, leaves the current visibility unchanged.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        'Maximierte Ausgabe wenn Baum ausgewählt ist
        Dim txt As String = e.Node.Text

        Select Case (txt)
            Case "Neu Installation"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = True
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = False
            Case "Update Installation"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = True
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = False
            Case "Applikation im IIS"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = True
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = False
            Case "Rechte für ASPNET"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = True
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = False
            Case "UTM/web.config"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = True
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = False
            Case "Dreamweaver MX"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = True
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = False
            Case "Visual Studio .NET"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = True
                Me.VersionCheck.Visible = False
            Case "SQL Server Installieren"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = True
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = False
            Case "Versionen"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = True
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = False
            Case "Version checken"
                Me.BasicGB.Visible = False
                Me.InstallNew.Visible = False
                Me.InstallUpdate.Visible = False
                Me.FuncRights.Visible = False
                Me.FuncApp.Visible = False
                Me.FuncConfig.Visible = False
                Me.HelpDB.Visible = False
                Me.HelpVersion.Visible = False
                Me.HelpMX.Visible = False
                Me.HelpVS.Visible = False
                Me.VersionCheck.Visible = True
        End Select

    End Sub

    ''' <summary>
    ''' Copies every .dll and .lic file from the start folder into the folder the user picked.
    ''' Messages go to Label4, and the routine stops at the first failure without undoing copies
    ''' already made.
    ''' </summary>
    Private Sub PasteDll(ByVal FileName As String)

        ' The save dialog is preset with a 22-character marker name, so a folder choice is
        ' detected by the last 22 characters still being that marker; any other name means the
        ' user typed or picked a file.
        Dim filetxt As String = Microsoft.VisualBasic.Right(FileName, 22)
        Select Case filetxt
            Case "All Menu dll's & lic's"
                ' Removing the marker leaves the folder path with its trailing separator, e.g.
                ' "C:\site\bin\All Menu dll's & lic's" becomes "C:\site\bin\", whose last five
                ' characters "\bin\" pass the check below after forward slashes are turned into
                ' backslashes.
                FileName = Replace(FileName, "All Menu dll's & lic's", "")
            Case Else
                Me.Label4.Text = "Error: Sie haben eine Datei gewählt, wiederholen Sie den Vorgang"
                Me.Label4.Visible = True
                Exit Sub
        End Select
        'Prüfe ob Dateiordner bin ist.
        If Microsoft.VisualBasic.Right(Replace(FileName, "/", "\"), 5) = "\bin\" Then
            Me.Label4.Visible = False
            ' Einfügen aller DLLs
            Dim Dateien As String()
            ' Zugriff auf alle Dateien des folgenden Verzeichnisses ermöglichen
            Dateien = System.IO.Directory.GetFiles(Me.Label3.Text + "\")
            Dim i As Integer
            ' Only files directly in the start folder are listed; subfolders are not searched, and
            ' an empty folder copies nothing without any message.
            For i = 0 To Dateien.Length() - 1
                ' ist die Datei im Verzeichnis eine DLL Datei ?
                If Microsoft.VisualBasic.Right(LCase(Dateien(i)), 4) = ".dll" Or _
                   Microsoft.VisualBasic.Right(LCase(Dateien(i)), 4) = ".lic" Then
                    ' The target path is made by replacing the source folder prefix with the
                    ' chosen folder, e.g. "D:\tool\a.dll" with Label3 "D:\tool" and target
                    ' "C:\site\bin\" becomes "C:\site\bin\a.dll". Existing files are overwritten
                    ' because the last argument is True.
                    Try
                        System.IO.File.Copy(Dateien(i), Replace(Dateien(i), Me.Label3.Text + "\", FileName), True)
                    Catch ex As Exception
                        ' The first failing copy ends the loop, so files after it are not copied
                        ' while earlier ones stay in place.
                        Me.Label4.Text = "Error: " + ex.Message
                        Me.Label4.Visible = True
                        Exit Sub
                    End Try
                End If
            Next i
            Exit Sub
        Else
            Me.Label4.Text = "Sie können nur in den \bin Ordner kopieren"
            Me.Label4.Visible = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' The dialog is used only to pick a folder; its preset file name is the marker PasteDll looks
    ''' for, so the user should leave the name unchanged and only move to the target bin folder.
    ''' </summary>
    Private Sub CopyDll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyDll.Click
        Dim MyDialog As New SaveFileDialog()

        MyDialog.InitialDirectory = ""
        MyDialog.Filter = "MeldenorProMenu.Net dll's (*.dll)|"
        MyDialog.FilterIndex = 1
        MyDialog.RestoreDirectory = True
        MyDialog.FileName = "All Menu dll's & lic's"

        If MyDialog.ShowDialog() = DialogResult.OK Then
            PasteDll(MyDialog.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Works step for step like PasteDll, but reports to Label4a so that messages appear on the
    ''' panel holding the CopyDLLa button.
    ''' </summary>
    Private Sub PasteDll2(ByVal FileName As String)
        'Datei in my directory einfügen
        Dim filetxt As String = Microsoft.VisualBasic.Right(FileName, 22)
        Select Case filetxt
            Case "All Menu dll's & lic's"
                FileName = Replace(FileName, "All Menu dll's & lic's", "")
            Case Else
                Me.Label4a.Text = "Error: Sie haben eine Datei gewählt, wiederholen Sie den Vorgang"
                Me.Label4a.Visible = True
                Exit Sub
        End Select
        'Prüfe ob Dateiordner bin ist.
        If Microsoft.VisualBasic.Right(Replace(FileName, "/", "\"), 5) = "\bin\" Then
            Me.Label4a.Visible = False
            ' Einfügen aller DLLs
            Dim Dateien As String()
            ' Zugriff auf alle Dateien des folgenden Verzeichnisses ermöglichen
            Dateien = System.IO.Directory.GetFiles(Me.Label3.Text + "\")
            Dim i As Integer
            For i = 0 To Dateien.Length() - 1
                ' ist die Datei im Verzeichnis eine DLL Datei ?
                If Microsoft.VisualBasic.Right(LCase(Dateien(i)), 4) = ".dll" Or _
                   Microsoft.VisualBasic.Right(LCase(Dateien(i)), 4) = ".lic" Then
                    Try
                        System.IO.File.Copy(Dateien(i), Replace(Dateien(i), Me.Label3.Text + "\", FileName), True)
                    Catch ex As Exception
                        Me.Label4a.Text = "Error: " + ex.Message
                        Me.Label4a.Visible = True
                        Exit Sub
                    End Try
                End If
            Next i
            Exit Sub
        Else
            Me.Label4a.Text = "Sie können nur in den \bin Ordner kopieren"
            Me.Label4a.Visible = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Hands a URL or file path to the shell, which opens it with the associated program; any
    ''' exception is discarded, so a failure shows nothing to the user.
    ''' </summary>
    Protected Sub OpenIE(ByVal File As String)
        Try
            Diagnostics.Process.Start(File)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Same folder-picking flow as CopyDll_Click, but routed to PasteDll2 so errors show in
    ''' Label4a.
    ''' </summary>
    Private Sub CopyDllA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyDLLa.Click
        Dim MyDialog As New SaveFileDialog()

        MyDialog.InitialDirectory = ""
        MyDialog.Filter = "MeldenorProMenu.Net dll's (*.dll)|"
        MyDialog.FilterIndex = 1
        MyDialog.RestoreDirectory = True
        MyDialog.FileName = "All Menu dll's & lic's"

        If MyDialog.ShowDialog() = DialogResult.OK Then
            PasteDll2(MyDialog.FileName)
        End If
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'Schließen des Programms
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Diagnostics.Process.Start("http://de.vendor.example/license.aspx?iid=license")
    End Sub

    ''' <summary>
    ''' Lets the user choose a default.aspx under the local web root and opens it through the local
    ''' web server rather than as a file.
    ''' </summary>
    Private Sub PictureBox7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox7.Click
        Dim fStream As System.IO.Stream
        Dim openFile As New OpenFileDialog
        Dim retString As String


        openFile.InitialDirectory = "c:\inetpub\wwwroot"
        ' The filter offers only files named default.aspx.
        openFile.Filter = "Project/UTM/designer/default.aspx|default.aspx"

        openFile.FilterIndex = 1
        openFile.RestoreDirectory = False
        If openFile.ShowDialog() = DialogResult.OK Then

            ' The stream is opened only to confirm the file can be read; it is closed again before
            ' the page is launched.
            fStream = openFile.OpenFile()

            If Not (fStream Is Nothing) Then

                retString = openFile.FileName
                retString = LCase(retString)
                retString = Replace(retString, openFile.InitialDirectory, "http://localhost")

                retString = Replace(retString, "\", "/")

                fStream.Close()
                OpenIE(retString)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns to the start view: the tree is collapsed and only BasicGB is shown, matching the
    ''' state after panel_Load except that the tree is no longer expanded.
    ''' </summary>
    Private Sub PictureBox8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox8.Click
        TreeView1.CollapseAll()
        Me.BasicGB.Visible = True
        Me.InstallNew.Visible = False
        Me.InstallUpdate.Visible = False
        Me.FuncRights.Visible = False
        Me.FuncApp.Visible = False
        Me.FuncConfig.Visible = False
        Me.HelpDB.Visible = False
        Me.HelpVersion.Visible = False
        Me.HelpMX.Visible = False
        Me.HelpVS.Visible = False
        Me.VersionCheck.Visible = False


    End Sub


    Private Sub PictureBox9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox9.Click
        'Knowledgebase
        Diagnostics.Process.Start("http://de.vendor.example/knowledgebase.aspx?TB=2")
    End Sub

    Private Sub PictureBox10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox10.Click
        'Forum
        Diagnostics.Process.Start("http://de.vendor.example/instantforum/default.aspx?TB=3")
    End Sub

    Private Sub PictureBox11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox11.Click
        Diagnostics.Process.Start("http://www.vendor.example")
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        'Hilfe // Öffnen der lokalen Version des IIS Managers
        Try
            ' If starting the console from the first path throws, the older Windows folder is
            ' tried. An error there is swallowed by OpenIE.
            Diagnostics.Process.Start("C:\Windows\System32\inetsrv\iis.msc")
        Catch
            OpenIE("C:\WINNT\System32\inetsrv\iis.msc")
        End Try
    End Sub

    Private Sub Security_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Security.Click
        Dim fStream As System.IO.Stream
        Dim openFile As New OpenFileDialog


        openFile.InitialDirectory = "c:\inetpub\wwwroot"
        openFile.Filter = "Project Folder\UTM (UTM Folder)|"
        openFile.FilterIndex = 1
        openFile.RestoreDirectory = True

        If openFile.ShowDialog() = DialogResult.OK Then

            fStream = openFile.OpenFile()

            If Not (fStream Is Nothing) Then
                fStream.Close()

            End If
        End If
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Starten der UTM Console App
        Try
            ' The relative program name is resolved by the system from the current folder and
            ' search path; passing False for Wait returns at once, and a missing program ends the
            ' handler silently.
            Shell("UTM.exe", AppWinStyle.NormalFocus, False)
        Catch
            Exit Sub
        End Try
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        'Starten der UTM Console App
        Try
            ' Same launch pattern as Button2_Click for the update program; failures are likewise
            ' ignored.
            Shell("UTM_Update.exe", AppWinStyle.NormalFocus, False)
        Catch
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Resets the version panel each time the pointer enters the check button: the download button
    ''' is hidden again and the wait text is placed in Label5 before any click.
    ''' </summary>
    Private Sub Button4_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.MouseEnter
        Label5.Visible = True
        Button5.Visible = False
        Label5.Text = "Bitte warten Sie bis der Abgleich erfolgt ist!"
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' checkVersion runs only when Label5 already holds text, such as the wait message set by
        ' Button4_MouseEnter.
        If Me.Label5.Text <> "" Then

            checkVersion()

        End If
    End Sub

    ''' <summary>
    ''' Reads the installed version locally, sends it to the web service and shows one of three
    ''' outcomes in Label5: newer version available, already current, or check not possible. Only
    ''' the first outcome reveals Button5.
    ''' </summary>
    Private Sub checkVersion()
        Dim VersionCurrent As String
        Dim blnVerIsNew As Boolean

        ' CheckVers supplies the version string passed to the service; its failure text is shown
        ' in full, including the stack trace from ex.ToString.
        Dim objVC As New FenriTo.CheckVers
        Try
            ' If Version() throws, the exception text goes to Label5 and the service is not asked.
            VersionCurrent = objVC.Version()
        Catch ex As Exception
            Me.Label5.Text = ex.ToString
            Exit Sub
        End Try

        ' Aufruf des Webservices
        Dim service As New www.brinevan.com.Service1
        ' The web service call is synchronous, so the window does not respond until the reply
        ' arrives. If the service cannot be reached, Label5 says so.
        Try
            ' CBool turns the service reply into True or False; a reply that cannot be converted
            ' throws here and is reported the same way as an unreachable service.
            blnVerIsNew = CBool(service.CheckVersion(VersionCurrent))
        Catch ex As Exception
            Me.Label5.Visible = True
            Me.Label5.Text = "Ein Versionsabgleich ist derzeit nicht möglich! Bitte versuchen Sie es später wieder."
            Exit Sub
        End Try
        If blnVerIsNew = True Then
            Me.Label5.Visible = True
            Me.Label5.Text = "Es ist eine neue Version verfügbar. Klicken Sie den Download Button! Bevor Sie die aktuelle Verson installieren können, müssen Sie die alte Version deinstalliern. Nutzen Sie hierzu die Software Funktion in der Systemsteuerung."
            ' The download button is shown only when a newer version is reported. It starts out
            ' hidden in the designer, and Button4_MouseEnter hides it again.
            Me.Button5.Visible = True
        Else
            Me.Label5.Visible = True
            Me.Label5.Text = "Sie haben die aktuellste Version. Ein erneuter Download ist nicht nötig!"
        End If

    End Sub

    ''' <summary>
    ''' The download opens through the shell's default browser; if no handler can be started, Label5
    ''' shows the retry message instead.
    ''' </summary>
    Private Sub Download(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            ' Starten des Downloads
            Diagnostics.Process.Start("http://de.vendor.example/download/MenuNet-Setup.zip")
        Catch ex As Exception
            Me.Label5.Visible = True
            Me.Label5.Text = "Ein Download ist derzeit nicht möglich! Bitte versuchen Sie es später wieder."
        End Try
    End Sub

#End Region
End Class
