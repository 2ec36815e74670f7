Partial Class panel
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents HPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents BasisP As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Security As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox11 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox10 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox9 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents HelpVS As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox13 As System.Windows.Forms.PictureBox
    Friend WithEvents VersionCheck As System.Windows.Forms.GroupBox
    Friend WithEvents HelpVersion As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox15 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents HelpMX As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox14 As System.Windows.Forms.PictureBox
    Friend WithEvents HelpDB As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox12 As System.Windows.Forms.PictureBox
    Friend WithEvents InstallUpdate As System.Windows.Forms.GroupBox
    Friend WithEvents Label4a As System.Windows.Forms.Label
    Friend WithEvents CopyDLLa As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents InstallNew As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CopyDll As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents FuncRights As System.Windows.Forms.GroupBox
    Friend WithEvents FuncConfig As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents FuncApp As System.Windows.Forms.GroupBox
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents BasicGB As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox16 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(panel))
        Me.HPanel = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.BasisP = New System.Windows.Forms.Panel
        Me.VersionCheck = New System.Windows.Forms.GroupBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.PictureBox16 = New System.Windows.Forms.PictureBox
        Me.HelpVS = New System.Windows.Forms.GroupBox
        Me.PictureBox13 = New System.Windows.Forms.PictureBox
        Me.HelpVersion = New System.Windows.Forms.GroupBox
        Me.PictureBox15 = New System.Windows.Forms.PictureBox
        Me.HelpMX = New System.Windows.Forms.GroupBox
        Me.PictureBox14 = New System.Windows.Forms.PictureBox
        Me.HelpDB = New System.Windows.Forms.GroupBox
        Me.PictureBox12 = New System.Windows.Forms.PictureBox
        Me.InstallUpdate = New System.Windows.Forms.GroupBox
        Me.Label4a = New System.Windows.Forms.Label
        Me.CopyDLLa = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.InstallNew = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CopyDll = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.FuncConfig = New System.Windows.Forms.GroupBox
        Me.PictureBox6 = New System.Windows.Forms.PictureBox
        Me.FuncRights = New System.Windows.Forms.GroupBox
        Me.Security = New System.Windows.Forms.Button
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.FuncApp = New System.Windows.Forms.GroupBox
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.BasicGB = New System.Windows.Forms.GroupBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox11 = New System.Windows.Forms.PictureBox
        Me.PictureBox10 = New System.Windows.Forms.PictureBox
        Me.PictureBox9 = New System.Windows.Forms.PictureBox
        Me.PictureBox8 = New System.Windows.Forms.PictureBox
        Me.PictureBox7 = New System.Windows.Forms.PictureBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.HPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.BasisP.SuspendLayout()
        Me.VersionCheck.SuspendLayout()
        Me.HelpVS.SuspendLayout()
        Me.HelpVersion.SuspendLayout()
        Me.HelpMX.SuspendLayout()
        Me.HelpDB.SuspendLayout()
        Me.InstallUpdate.SuspendLayout()
        Me.InstallNew.SuspendLayout()
        Me.FuncConfig.SuspendLayout()
        Me.FuncRights.SuspendLayout()
        Me.FuncApp.SuspendLayout()
        Me.BasicGB.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'HPanel
        '
        Me.HPanel.BackgroundImage = CType(resources.GetObject("HPanel.BackgroundImage"), System.Drawing.Image)
        Me.HPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HPanel.Controls.Add(Me.Label3)
        Me.HPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HPanel.Location = New System.Drawing.Point(5, 5)
        Me.HPanel.Name = "HPanel"
        Me.HPanel.Size = New System.Drawing.Size(564, 72)
        Me.HPanel.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(472, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Visible = False
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(5, 77)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(564, 3)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.TreeView1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.DockPadding.All = 5
        Me.Panel1.Location = New System.Drawing.Point(5, 80)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(203, 319)
        Me.Panel1.TabIndex = 2
        '
        'Button3
        '
        Me.Button3.BackgroundImage = CType(resources.GetObject("Button3.BackgroundImage"), System.Drawing.Image)
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Location = New System.Drawing.Point(16, 288)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(88, 23)
        Me.Button3.TabIndex = 6
        Me.Button3.Text = "Lizenz kaufen"
        '
        'Button1
        '
        Me.Button1.BackgroundImage = CType(resources.GetObject("Button1.BackgroundImage"), System.Drawing.Image)
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Location = New System.Drawing.Point(108, 288)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(76, 23)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Schließen"
        '
        'TreeView1
        '
        Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Indent = 27
        Me.TreeView1.ItemHeight = 18
        Me.TreeView1.Location = New System.Drawing.Point(5, 5)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Nodes.AddRange(New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Designer Installation", 4, 5, New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Neu Installation", 2, 3), New System.Windows.Forms.TreeNode("Update Installation")}), New System.Windows.Forms.TreeNode("Funktionen / Infos", 4, 5, New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Applikation im IIS", 8, 9), New System.Windows.Forms.TreeNode("Rechte für ASPNET", 18, 19), New System.Windows.Forms.TreeNode("UTM/web.config", 16, 17)}), New System.Windows.Forms.TreeNode("Neue Version", 4, 5, New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Version checken", 16, 17)}), New System.Windows.Forms.TreeNode("Quick Hilfe", 4, 5, New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Dreamweaver MX", 6, 7), New System.Windows.Forms.TreeNode("SQL Server Installieren", 10, 11), New System.Windows.Forms.TreeNode("Versionen", 14, 15), New System.Windows.Forms.TreeNode("Visual Studio .NET", 12, 13)})})
        Me.TreeView1.Scrollable = False
        Me.TreeView1.SelectedImageIndex = 1
        Me.TreeView1.Size = New System.Drawing.Size(189, 259)
        Me.TreeView1.Sorted = True
        Me.TreeView1.TabIndex = 4
        '
        'Splitter2
        '
        Me.Splitter2.Location = New System.Drawing.Point(208, 80)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(3, 319)
        Me.Splitter2.TabIndex = 3
        Me.Splitter2.TabStop = False
        '
        'BasisP
        '
        Me.BasisP.AutoScroll = True
        Me.BasisP.AutoScrollMargin = New System.Drawing.Size(5, 5)
        Me.BasisP.BackColor = System.Drawing.Color.White
        Me.BasisP.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.BasisP.Controls.Add(Me.VersionCheck)
        Me.BasisP.Controls.Add(Me.HelpVS)
        Me.BasisP.Controls.Add(Me.HelpVersion)
        Me.BasisP.Controls.Add(Me.HelpMX)
        Me.BasisP.Controls.Add(Me.HelpDB)
        Me.BasisP.Controls.Add(Me.InstallUpdate)
        Me.BasisP.Controls.Add(Me.InstallNew)
        Me.BasisP.Controls.Add(Me.FuncConfig)
        Me.BasisP.Controls.Add(Me.FuncRights)
        Me.BasisP.Controls.Add(Me.FuncApp)
        Me.BasisP.Controls.Add(Me.BasicGB)
        Me.BasisP.Controls.Add(Me.Panel3)
        Me.BasisP.Controls.Add(Me.GroupBox1)
        Me.BasisP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BasisP.DockPadding.All = 5
        Me.BasisP.Location = New System.Drawing.Point(211, 80)
        Me.BasisP.Name = "BasisP"
        Me.BasisP.Size = New System.Drawing.Size(358, 319)
        Me.BasisP.TabIndex = 6
        '
        'VersionCheck
        '
        Me.VersionCheck.Controls.Add(Me.Button5)
        Me.VersionCheck.Controls.Add(Me.Label5)
        Me.VersionCheck.Controls.Add(Me.Button4)
        Me.VersionCheck.Controls.Add(Me.PictureBox16)
        Me.VersionCheck.Dock = System.Windows.Forms.DockStyle.Top
        Me.VersionCheck.Location = New System.Drawing.Point(5, 7126)
        Me.VersionCheck.Name = "VersionCheck"
        Me.VersionCheck.Size = New System.Drawing.Size(327, 328)
        Me.VersionCheck.TabIndex = 31
        Me.VersionCheck.TabStop = False
        Me.VersionCheck.Text = "Auf neue Version prüfen "
        Me.VersionCheck.Visible = False
        '
        'Button5
        '
        Me.Button5.BackgroundImage = CType(resources.GetObject("Button5.BackgroundImage"), System.Drawing.Image)
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button5.Location = New System.Drawing.Point(16, 264)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(192, 23)
        Me.Button5.TabIndex = 3
        Me.Button5.Text = "Download der aktuellen Version"
        Me.Button5.Visible = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 168)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(296, 88)
        Me.Label5.TabIndex = 2
        Me.Label5.Visible = False
        '
        'Button4
        '
        Me.Button4.BackgroundImage = CType(resources.GetObject("Button4.BackgroundImage"), System.Drawing.Image)
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Location = New System.Drawing.Point(16, 128)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(152, 23)
        Me.Button4.TabIndex = 1
        Me.Button4.Text = "Auf neue Version prüfen"
        '
        'PictureBox16
        '
        Me.PictureBox16.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox16.Image = CType(resources.GetObject("PictureBox16.Image"), System.Drawing.Image)
        Me.PictureBox16.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox16.Name = "PictureBox16"
        Me.PictureBox16.Size = New System.Drawing.Size(321, 304)
        Me.PictureBox16.TabIndex = 0
        Me.PictureBox16.TabStop = False
        '
        'HelpVS
        '
        Me.HelpVS.Controls.Add(Me.PictureBox13)
        Me.HelpVS.Dock = System.Windows.Forms.DockStyle.Top
        Me.HelpVS.Location = New System.Drawing.Point(5, 4982)
        Me.HelpVS.Name = "HelpVS"
        Me.HelpVS.Size = New System.Drawing.Size(327, 2144)
        Me.HelpVS.TabIndex = 30
        Me.HelpVS.TabStop = False
        Me.HelpVS.Text = "Mit Visual Studio .NET arbeiten"
        Me.HelpVS.Visible = False
        '
        'PictureBox13
        '
        Me.PictureBox13.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox13.Image = CType(resources.GetObject("PictureBox13.Image"), System.Drawing.Image)
        Me.PictureBox13.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox13.Name = "PictureBox13"
        Me.PictureBox13.Size = New System.Drawing.Size(321, 2120)
        Me.PictureBox13.TabIndex = 0
        Me.PictureBox13.TabStop = False
        '
        'HelpVersion
        '
        Me.HelpVersion.Controls.Add(Me.PictureBox15)
        Me.HelpVersion.Dock = System.Windows.Forms.DockStyle.Top
        Me.HelpVersion.Location = New System.Drawing.Point(5, 4714)
        Me.HelpVersion.Name = "HelpVersion"
        Me.HelpVersion.Size = New System.Drawing.Size(327, 268)
        Me.HelpVersion.TabIndex = 29
        Me.HelpVersion.TabStop = False
        Me.HelpVersion.Text = "Software Versionen"
        Me.HelpVersion.Visible = False
        '
        'PictureBox15
        '
        Me.PictureBox15.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox15.Image = CType(resources.GetObject("PictureBox15.Image"), System.Drawing.Image)
        Me.PictureBox15.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Size = New System.Drawing.Size(321, 240)
        Me.PictureBox15.TabIndex = 0
        Me.PictureBox15.TabStop = False
        '
        'HelpMX
        '
        Me.HelpMX.Controls.Add(Me.PictureBox14)
        Me.HelpMX.Dock = System.Windows.Forms.DockStyle.Top
        Me.HelpMX.Location = New System.Drawing.Point(5, 3957)
        Me.HelpMX.Name = "HelpMX"
        Me.HelpMX.Size = New System.Drawing.Size(327, 757)
        Me.HelpMX.TabIndex = 28
        Me.HelpMX.TabStop = False
        Me.HelpMX.Text = "Mit Dreamweaver MX arbeiten"
        Me.HelpMX.Visible = False
        '
        'PictureBox14
        '
        Me.PictureBox14.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox14.Image = CType(resources.GetObject("PictureBox14.Image"), System.Drawing.Image)
        Me.PictureBox14.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox14.Name = "PictureBox14"
        Me.PictureBox14.Size = New System.Drawing.Size(321, 728)
        Me.PictureBox14.TabIndex = 0
        Me.PictureBox14.TabStop = False
        '
        'HelpDB
        '
        Me.HelpDB.Controls.Add(Me.PictureBox12)
        Me.HelpDB.Dock = System.Windows.Forms.DockStyle.Top
        Me.HelpDB.Location = New System.Drawing.Point(5, 3588)
        Me.HelpDB.Name = "HelpDB"
        Me.HelpDB.Size = New System.Drawing.Size(327, 369)
        Me.HelpDB.TabIndex = 27
        Me.HelpDB.TabStop = False
        Me.HelpDB.Text = "SQL Server Installieren"
        Me.HelpDB.Visible = False
        '
        'PictureBox12
        '
        Me.PictureBox12.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox12.Image = CType(resources.GetObject("PictureBox12.Image"), System.Drawing.Image)
        Me.PictureBox12.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox12.Name = "PictureBox12"
        Me.PictureBox12.Size = New System.Drawing.Size(321, 344)
        Me.PictureBox12.TabIndex = 0
        Me.PictureBox12.TabStop = False
        '
        'InstallUpdate
        '
        Me.InstallUpdate.Controls.Add(Me.Label4a)
        Me.InstallUpdate.Controls.Add(Me.CopyDLLa)
        Me.InstallUpdate.Controls.Add(Me.Button6)
        Me.InstallUpdate.Controls.Add(Me.PictureBox3)
        Me.InstallUpdate.Dock = System.Windows.Forms.DockStyle.Top
        Me.InstallUpdate.Location = New System.Drawing.Point(5, 2716)
        Me.InstallUpdate.Name = "InstallUpdate"
        Me.InstallUpdate.Size = New System.Drawing.Size(327, 872)
        Me.InstallUpdate.TabIndex = 26
        Me.InstallUpdate.TabStop = False
        Me.InstallUpdate.Text = "Update Installation"
        Me.InstallUpdate.Visible = False
        '
        'Label4a
        '
        Me.Label4a.BackColor = System.Drawing.SystemColors.Window
        Me.Label4a.ForeColor = System.Drawing.Color.DarkRed
        Me.Label4a.Location = New System.Drawing.Point(16, 392)
        Me.Label4a.Name = "Label4a"
        Me.Label4a.Size = New System.Drawing.Size(296, 32)
        Me.Label4a.TabIndex = 14
        Me.Label4a.Text = "Error"
        Me.Label4a.Visible = False
        '
        'CopyDLLa
        '
        Me.CopyDLLa.BackColor = System.Drawing.SystemColors.Window
        Me.CopyDLLa.BackgroundImage = CType(resources.GetObject("CopyDLLa.BackgroundImage"), System.Drawing.Image)
        Me.CopyDLLa.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CopyDLLa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.CopyDLLa.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CopyDLLa.Location = New System.Drawing.Point(56, 368)
        Me.CopyDLLa.Name = "CopyDLLa"
        Me.CopyDLLa.Size = New System.Drawing.Size(152, 22)
        Me.CopyDLLa.TabIndex = 13
        Me.CopyDLLa.Text = "Installation DLL's"
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.SystemColors.Window
        Me.Button6.BackgroundImage = CType(resources.GetObject("Button6.BackgroundImage"), System.Drawing.Image)
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.ForeColor = System.Drawing.Color.Black
        Me.Button6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button6.Location = New System.Drawing.Point(56, 208)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(152, 22)
        Me.Button6.TabIndex = 12
        Me.Button6.Text = "Update Installation"
        '
        'PictureBox3
        '
        Me.PictureBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(321, 848)
        Me.PictureBox3.TabIndex = 0
        Me.PictureBox3.TabStop = False
        '
        'InstallNew
        '
        Me.InstallNew.Controls.Add(Me.Label4)
        Me.InstallNew.Controls.Add(Me.CopyDll)
        Me.InstallNew.Controls.Add(Me.Button2)
        Me.InstallNew.Controls.Add(Me.PictureBox2)
        Me.InstallNew.Dock = System.Windows.Forms.DockStyle.Top
        Me.InstallNew.Location = New System.Drawing.Point(5, 1903)
        Me.InstallNew.Name = "InstallNew"
        Me.InstallNew.Size = New System.Drawing.Size(327, 813)
        Me.InstallNew.TabIndex = 25
        Me.InstallNew.TabStop = False
        Me.InstallNew.Text = "Neu Installation"
        Me.InstallNew.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Window
        Me.Label4.ForeColor = System.Drawing.Color.DarkRed
        Me.Label4.Location = New System.Drawing.Point(16, 344)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(296, 32)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Error"
        Me.Label4.Visible = False
        '
        'CopyDll
        '
        Me.CopyDll.BackColor = System.Drawing.SystemColors.Window
        Me.CopyDll.BackgroundImage = CType(resources.GetObject("CopyDll.BackgroundImage"), System.Drawing.Image)
        Me.CopyDll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CopyDll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.CopyDll.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CopyDll.Location = New System.Drawing.Point(56, 320)
        Me.CopyDll.Name = "CopyDll"
        Me.CopyDll.Size = New System.Drawing.Size(152, 22)
        Me.CopyDll.TabIndex = 8
        Me.CopyDll.Text = "Installation DLL's"
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.Window
        Me.Button2.BackgroundImage = CType(resources.GetObject("Button2.BackgroundImage"), System.Drawing.Image)
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button2.Location = New System.Drawing.Point(56, 160)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(152, 22)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "Designer Installation"
        '
        'PictureBox2
        '
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(321, 792)
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'FuncConfig
        '
        Me.FuncConfig.Controls.Add(Me.PictureBox6)
        Me.FuncConfig.Dock = System.Windows.Forms.DockStyle.Top
        Me.FuncConfig.Location = New System.Drawing.Point(5, 1630)
        Me.FuncConfig.Name = "FuncConfig"
        Me.FuncConfig.Size = New System.Drawing.Size(327, 273)
        Me.FuncConfig.TabIndex = 24
        Me.FuncConfig.TabStop = False
        Me.FuncConfig.Text = "UTM/web.config"
        Me.FuncConfig.Visible = False
        '
        'PictureBox6
        '
        Me.PictureBox6.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(321, 248)
        Me.PictureBox6.TabIndex = 0
        Me.PictureBox6.TabStop = False
        '
        'FuncRights
        '
        Me.FuncRights.Controls.Add(Me.Security)
        Me.FuncRights.Controls.Add(Me.PictureBox5)
        Me.FuncRights.Dock = System.Windows.Forms.DockStyle.Top
        Me.FuncRights.Location = New System.Drawing.Point(5, 1005)
        Me.FuncRights.Name = "FuncRights"
        Me.FuncRights.Size = New System.Drawing.Size(327, 625)
        Me.FuncRights.TabIndex = 23
        Me.FuncRights.TabStop = False
        Me.FuncRights.Text = "Rechte für ASPNET"
        Me.FuncRights.Visible = False
        '
        'Security
        '
        Me.Security.BackColor = System.Drawing.SystemColors.Window
        Me.Security.BackgroundImage = CType(resources.GetObject("Security.BackgroundImage"), System.Drawing.Image)
        Me.Security.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Security.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Security.Location = New System.Drawing.Point(56, 584)
        Me.Security.Name = "Security"
        Me.Security.Size = New System.Drawing.Size(224, 22)
        Me.Security.TabIndex = 11
        Me.Security.Text = "Lese- und Schreibrechte für ASPNET"
        '
        'PictureBox5
        '
        Me.PictureBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(321, 600)
        Me.PictureBox5.TabIndex = 0
        Me.PictureBox5.TabStop = False
        '
        'FuncApp
        '
        Me.FuncApp.Controls.Add(Me.LinkLabel2)
        Me.FuncApp.Controls.Add(Me.PictureBox4)
        Me.FuncApp.Dock = System.Windows.Forms.DockStyle.Top
        Me.FuncApp.Location = New System.Drawing.Point(5, 580)
        Me.FuncApp.Name = "FuncApp"
        Me.FuncApp.Size = New System.Drawing.Size(327, 425)
        Me.FuncApp.TabIndex = 22
        Me.FuncApp.TabStop = False
        Me.FuncApp.Text = "Application im IIS"
        Me.FuncApp.Visible = False
        '
        'LinkLabel2
        '
        Me.LinkLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel2.Image = CType(resources.GetObject("LinkLabel2.Image"), System.Drawing.Image)
        Me.LinkLabel2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LinkLabel2.LinkArea = New System.Windows.Forms.LinkArea(0, 40)
        Me.LinkLabel2.LinkColor = System.Drawing.Color.Black
        Me.LinkLabel2.Location = New System.Drawing.Point(56, 352)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LinkLabel2.Size = New System.Drawing.Size(256, 40)
        Me.LinkLabel2.TabIndex = 11
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "Internet Information Server öffnen (IIS)"
        Me.LinkLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox4
        '
        Me.PictureBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(321, 400)
        Me.PictureBox4.TabIndex = 0
        Me.PictureBox4.TabStop = False
        '
        'BasicGB
        '
        Me.BasicGB.Controls.Add(Me.PictureBox1)
        Me.BasicGB.Dock = System.Windows.Forms.DockStyle.Top
        Me.BasicGB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BasicGB.Location = New System.Drawing.Point(5, 68)
        Me.BasicGB.Name = "BasicGB"
        Me.BasicGB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BasicGB.Size = New System.Drawing.Size(327, 512)
        Me.BasicGB.TabIndex = 21
        Me.BasicGB.TabStop = False
        Me.BasicGB.Text = "Control Panel Übersicht"
        Me.BasicGB.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(3, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(321, 488)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(5, 60)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(327, 8)
        Me.Panel3.TabIndex = 11
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.White
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(5, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(327, 55)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Basis Funktionen"
        '
        'Panel2
        '
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.PictureBox11)
        Me.Panel2.Controls.Add(Me.PictureBox10)
        Me.Panel2.Controls.Add(Me.PictureBox9)
        Me.Panel2.Controls.Add(Me.PictureBox8)
        Me.Panel2.Controls.Add(Me.PictureBox7)
        Me.Panel2.Location = New System.Drawing.Point(1, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(324, 41)
        Me.Panel2.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(144, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 32)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Fenster aktualisieren"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(40, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 32)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Menü- Designer"
        '
        'PictureBox11
        '
        Me.PictureBox11.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox11.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox11.Image = CType(resources.GetObject("PictureBox11.Image"), System.Drawing.Image)
        Me.PictureBox11.Location = New System.Drawing.Point(288, 6)
        Me.PictureBox11.Name = "PictureBox11"
        Me.PictureBox11.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox11.TabIndex = 11
        Me.PictureBox11.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox11, "Homepage www.vendor.example")
        '
        'PictureBox10
        '
        Me.PictureBox10.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox10.Image = CType(resources.GetObject("PictureBox10.Image"), System.Drawing.Image)
        Me.PictureBox10.Location = New System.Drawing.Point(256, 6)
        Me.PictureBox10.Name = "PictureBox10"
        Me.PictureBox10.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox10.TabIndex = 10
        Me.PictureBox10.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox10, "Diskutieren Sie mit im Forum")
        '
        'PictureBox9
        '
        Me.PictureBox9.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        Me.PictureBox9.Location = New System.Drawing.Point(224, 6)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox9.TabIndex = 9
        Me.PictureBox9.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox9, "Hier gelangen Sie zu unserer Knowledge Base")
        '
        'PictureBox8
        '
        Me.PictureBox8.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox8.Image = CType(resources.GetObject("PictureBox8.Image"), System.Drawing.Image)
        Me.PictureBox8.Location = New System.Drawing.Point(112, 6)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox8.TabIndex = 8
        Me.PictureBox8.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox8, "Das Control Panel aktualisieren")
        '
        'PictureBox7
        '
        Me.PictureBox7.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(8, 6)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox7.TabIndex = 7
        Me.PictureBox7.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox7, "Menü- Designer im Projekt öffnen")
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TextBox1.Location = New System.Drawing.Point(16, 264)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(169, 20)
        Me.TextBox1.TabIndex = 7
        Me.TextBox1.Text = "NetBios"
        '
        'panel
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(574, 404)
        Me.Controls.Add(Me.BasisP)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.HPanel)
        Me.DockPadding.All = 5
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "panel"
        Me.Text = "MELDENOR Pro Menu .Net Control Panel"
        Me.HPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.BasisP.ResumeLayout(False)
        Me.VersionCheck.ResumeLayout(False)
        Me.HelpVS.ResumeLayout(False)
        Me.HelpVersion.ResumeLayout(False)
        Me.HelpMX.ResumeLayout(False)
        Me.HelpDB.ResumeLayout(False)
        Me.InstallUpdate.ResumeLayout(False)
        Me.InstallNew.ResumeLayout(False)
        Me.FuncConfig.ResumeLayout(False)
        Me.FuncRights.ResumeLayout(False)
        Me.FuncApp.ResumeLayout(False)
        Me.BasicGB.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
