Partial Class Form1
    Inherits valtaNo.HotKey.HotKeys

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents TreeContext As System.Windows.Forms.ContextMenu
    Friend WithEvents ContextTextBox As System.Windows.Forms.ContextMenu
    Friend WithEvents TimerBalloon As System.Windows.Forms.Timer
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TreeView1 As valtaNo.DragDropPersistingTreeView
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents StatusFilename As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusShortcut As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents ToolBar As valtaNo.PelleLia.ToolBar
    Friend WithEvents TextBox1 As MyRTFBox
    Friend WithEvents comFontSize As System.Windows.Forms.ComboBox
    Friend WithEvents comFontType As System.Windows.Forms.ComboBox
    Friend WithEvents StatusZoom As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusProg As System.Windows.Forms.StatusBarPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.TreeContext = New System.Windows.Forms.ContextMenu
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextTextBox = New System.Windows.Forms.ContextMenu
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.TimerBalloon = New System.Windows.Forms.Timer(Me.components)
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusFilename = New System.Windows.Forms.StatusBarPanel
        Me.StatusShortcut = New System.Windows.Forms.StatusBarPanel
        Me.StatusZoom = New System.Windows.Forms.StatusBarPanel
        Me.StatusProg = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TreeView1 = New valtaNo.DragDropPersistingTreeView
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TextBox1 = New MyRTFBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.ToolBar = New valtaNo.PelleLia.ToolBar
        Me.comFontSize = New System.Windows.Forms.ComboBox
        Me.comFontType = New System.Windows.Forms.ComboBox
        CType(Me.StatusFilename, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusShortcut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusProg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'NotifyIcon
        '
        Me.NotifyIcon.Text = "PhraseWriter"
        Me.NotifyIcon.Visible = True
        '
        'TimerBalloon
        '
        Me.TimerBalloon.Interval = 1000
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 525)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusFilename, Me.StatusShortcut, Me.StatusZoom, Me.StatusProg, Me.StatusBarPanel1})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(608, 20)
        Me.StatusBar1.TabIndex = 15
        Me.StatusBar1.Text = "StatusBar1"
        '
        'StatusFilename
        '
        Me.StatusFilename.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusFilename.Width = 242
        '
        'StatusShortcut
        '
        Me.StatusShortcut.Width = 130
        '
        'StatusZoom
        '
        Me.StatusZoom.Text = "Zoom: 100%"
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.StatusBarPanel1.Width = 20
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TreeView1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 22)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(208, 503)
        Me.Panel2.TabIndex = 16
        '
        'TreeView1
        '
        Me.TreeView1.AllowDrop = True
        Me.TreeView1.AllowNodeMove = True
        Me.TreeView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeView1.ContextMenu = Me.TreeContext
        Me.TreeView1.HasChanges = False
        Me.TreeView1.HideSelection = False
        Me.TreeView1.ImageIndex = 2
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.LabelEdit = True
        Me.TreeView1.Location = New System.Drawing.Point(8, 8)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.RaiseDragDropEvent = True
        Me.TreeView1.SelectedImageIndex = 2
        Me.TreeView1.Size = New System.Drawing.Size(200, 486)
        Me.TreeView1.TabIndex = 8
        '
        'Splitter2
        '
        Me.Splitter2.Location = New System.Drawing.Point(208, 22)
        Me.Splitter2.MinExtra = 10
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(8, 503)
        Me.Splitter2.TabIndex = 17
        Me.Splitter2.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(216, 22)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(392, 232)
        Me.Panel1.TabIndex = 18
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.ContextMenu = Me.ContextTextBox
        Me.TextBox1.HideSelection = False
        Me.TextBox1.Location = New System.Drawing.Point(0, 8)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ShowSelectionMargin = True
        Me.TextBox1.Size = New System.Drawing.Size(384, 220)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.Text = ""
        Me.TextBox1.WordWrap = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.GroupBox1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.DockPadding.Bottom = 9
        Me.Panel3.DockPadding.Right = 9
        Me.Panel3.DockPadding.Top = 9
        Me.Panel3.Location = New System.Drawing.Point(216, 254)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(392, 271)
        Me.Panel3.TabIndex = 21
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(383, 253)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Variablen"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(368, 234)
        Me.Label1.TabIndex = 5
        '
        'Splitter1
        '
        Me.Splitter1.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(216, 254)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(392, 8)
        Me.Splitter1.TabIndex = 23
        Me.Splitter1.TabStop = False
        '
        'ToolBar
        '
        Me.ToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBar.ButtonSize = New System.Drawing.Size(16, 16)
        Me.ToolBar.DropDownArrows = True
        Me.ToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar.Name = "ToolBar"
        Me.ToolBar.ShowToolTips = True
        Me.ToolBar.Size = New System.Drawing.Size(608, 22)
        Me.ToolBar.TabIndex = 2
        '
        'comFontSize
        '
        Me.comFontSize.Location = New System.Drawing.Point(456, 0)
        Me.comFontSize.Name = "comFontSize"
        Me.comFontSize.Size = New System.Drawing.Size(56, 21)
        Me.comFontSize.TabIndex = 24
        Me.comFontSize.Visible = False
        '
        'comFontType
        '
        Me.comFontType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontType.Location = New System.Drawing.Point(216, 0)
        Me.comFontType.Name = "comFontType"
        Me.comFontType.Size = New System.Drawing.Size(216, 21)
        Me.comFontType.TabIndex = 25
        Me.comFontType.Visible = False
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(608, 545)
        Me.Controls.Add(Me.comFontType)
        Me.Controls.Add(Me.comFontSize)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.ToolBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu
        Me.MinimumSize = New System.Drawing.Size(0, 120)
        Me.Name = "Form1"
        Me.Opacity = 0
        Me.Text = "PhraseWriter"
        CType(Me.StatusFilename, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusShortcut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusZoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusProg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
