Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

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

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Pesgo1 As Gigasoft.ProEssentials.Pesgo
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MIGraph As System.Windows.Forms.MenuItem
    Friend WithEvents MIGraphClearData As System.Windows.Forms.MenuItem
    Friend WithEvents MIGraphResetStyle As System.Windows.Forms.MenuItem
    Friend WithEvents MIAbout As System.Windows.Forms.MenuItem
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents MIGraphSetup As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Pesgo1 = New Gigasoft.ProEssentials.Pesgo
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MIGraph = New System.Windows.Forms.MenuItem
        Me.MIGraphSetup = New System.Windows.Forms.MenuItem
        Me.MIGraphClearData = New System.Windows.Forms.MenuItem
        Me.MIGraphResetStyle = New System.Windows.Forms.MenuItem
        Me.MIAbout = New System.Windows.Forms.MenuItem
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(24, 24)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(488, 272)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Pesgo1
        '
        Me.Pesgo1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pesgo1.Location = New System.Drawing.Point(0, 0)
        Me.Pesgo1.Name = "Pesgo1"
        Me.Pesgo1.Size = New System.Drawing.Size(584, 475)
        Me.Pesgo1.TabIndex = 35
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MIGraph, Me.MIAbout})
        '
        'MIGraph
        '
        Me.MIGraph.Index = 0
        Me.MIGraph.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MIGraphSetup, Me.MIGraphClearData, Me.MIGraphResetStyle})
        Me.MIGraph.Text = "Graph"
        '
        'MIGraphSetup
        '
        Me.MIGraphSetup.Index = 0
        Me.MIGraphSetup.Text = "Setup"
        '
        'MIGraphClearData
        '
        Me.MIGraphClearData.Index = 1
        Me.MIGraphClearData.Text = "Clear Data"
        '
        'MIGraphResetStyle
        '
        Me.MIGraphResetStyle.Index = 2
        Me.MIGraphResetStyle.Text = "Reset"
        '
        'MIAbout
        '
        Me.MIAbout.Index = 1
        Me.MIAbout.Text = "About"
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 475)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(584, 22)
        Me.StatusBar1.TabIndex = 36
        Me.StatusBar1.Text = "StatusBar1"
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(584, 497)
        Me.Controls.Add(Me.Pesgo1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "MainForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cloud Sensor Graph II"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
