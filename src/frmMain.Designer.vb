Partial Class frmMain
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	' NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer. 
	'Do not modify it using the code editor.
	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
	Friend WithEvents mnuTools As System.Windows.Forms.MenuItem
	Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents sbrMain As System.Windows.Forms.StatusBar
    Friend WithEvents sbrText As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbrProgressBar As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbrRunningText As System.Windows.Forms.StatusBarPanel
	Friend WithEvents sbrDebugMode As System.Windows.Forms.StatusBarPanel
	Friend WithEvents sbrTraceMode As System.Windows.Forms.StatusBarPanel
	Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
	Friend WithEvents Trace1 As MotifScore.AppTrace
    Friend WithEvents Debug1 As MotifScore.AppDebug
    Friend WithEvents mnuWindow As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTileHorizontal As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTileVertical As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCascade As System.Windows.Forms.MenuItem
    Friend WithEvents mnuArrangeIcons As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMotifScore As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuMotifScore = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuTools = New System.Windows.Forms.MenuItem
        Me.mnuOptions = New System.Windows.Forms.MenuItem
        Me.mnuWindow = New System.Windows.Forms.MenuItem
        Me.mnuTileHorizontal = New System.Windows.Forms.MenuItem
        Me.mnuTileVertical = New System.Windows.Forms.MenuItem
        Me.mnuCascade = New System.Windows.Forms.MenuItem
        Me.mnuArrangeIcons = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem
        Me.sbrMain = New System.Windows.Forms.StatusBar
        Me.sbrText = New System.Windows.Forms.StatusBarPanel
        Me.sbrProgressBar = New System.Windows.Forms.StatusBarPanel
        Me.sbrRunningText = New System.Windows.Forms.StatusBarPanel
        Me.sbrDebugMode = New System.Windows.Forms.StatusBarPanel
        Me.sbrTraceMode = New System.Windows.Forms.StatusBarPanel
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Trace1 = New MotifScore.AppTrace
        Me.Debug1 = New MotifScore.AppDebug
        CType(Me.sbrText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbrProgressBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbrRunningText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbrDebugMode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbrTraceMode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuTools, Me.mnuWindow, Me.MenuItem3})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMotifScore, Me.MenuItem4, Me.mnuExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuMotifScore
        '
        Me.mnuMotifScore.Index = 0
        Me.mnuMotifScore.Text = "&Motif Score"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 2
        Me.mnuExit.Text = "E&xit"
        '
        'mnuTools
        '
        Me.mnuTools.Index = 1
        Me.mnuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptions})
        Me.mnuTools.Text = "&Tools"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 0
        Me.mnuOptions.Text = "&Options..."
        '
        'mnuWindow
        '
        Me.mnuWindow.Index = 2
        Me.mnuWindow.MdiList = True
        Me.mnuWindow.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTileHorizontal, Me.mnuTileVertical, Me.mnuCascade, Me.mnuArrangeIcons})
        Me.mnuWindow.Text = "&Window"
        '
        'mnuTileHorizontal
        '
        Me.mnuTileHorizontal.Index = 0
        Me.mnuTileHorizontal.Text = "Tile &Horizontal"
        '
        'mnuTileVertical
        '
        Me.mnuTileVertical.Index = 1
        Me.mnuTileVertical.Text = "Tile &Vertical"
        '
        'mnuCascade
        '
        Me.mnuCascade.Index = 2
        Me.mnuCascade.Text = "&Cascade"
        '
        'mnuArrangeIcons
        '
        Me.mnuArrangeIcons.Index = 3
        Me.mnuArrangeIcons.Text = "&Arrange Icons"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 3
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpAbout})
        Me.MenuItem3.Text = "&Help"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Index = 0
        Me.mnuHelpAbout.Text = "&About"
        '
        'sbrMain
        '
        Me.sbrMain.Location = New System.Drawing.Point(0, 480)
        Me.sbrMain.Name = "sbrMain"
        Me.sbrMain.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbrText, Me.sbrProgressBar, Me.sbrRunningText, Me.sbrDebugMode, Me.sbrTraceMode})
        Me.sbrMain.ShowPanels = True
        Me.sbrMain.Size = New System.Drawing.Size(1058, 22)
        Me.sbrMain.TabIndex = 3
        '
        'sbrText
        '
        Me.sbrText.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbrText.Width = 794
        '
        'sbrRunningText
        '
        Me.sbrRunningText.MinWidth = 100
        '
        'sbrDebugMode
        '
        Me.sbrDebugMode.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.sbrDebugMode.MinWidth = 24
        Me.sbrDebugMode.ToolTipText = "Debug Mode"
        Me.sbrDebugMode.Width = 24
        '
        'sbrTraceMode
        '
        Me.sbrTraceMode.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.sbrTraceMode.MinWidth = 24
        Me.sbrTraceMode.ToolTipText = "Tracing"
        Me.sbrTraceMode.Width = 24
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(-100, -100)
        Me.ProgressBar1.Maximum = 50000
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(100, 32)
        Me.ProgressBar1.TabIndex = 5
        '
        'Trace1
        '
        Me.Trace1.Location = New System.Drawing.Point(-100, -100)
        Me.Trace1.Name = "Trace1"
        Me.Trace1.Size = New System.Drawing.Size(37, 33)
        Me.Trace1.TabIndex = 6
        Me.Trace1.TraceMode = MotifScore.AppTrace.TraceModes.TraceModeOff
        '
        'Debug1
        '
        Me.Debug1.DebugMode = MotifScore.AppDebug.DebugModes.DebugModeOff
        Me.Debug1.Location = New System.Drawing.Point(-100, -100)
        Me.Debug1.Name = "Debug1"
        Me.Debug1.Size = New System.Drawing.Size(37, 33)
        Me.Debug1.TabIndex = 7
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1058, 502)
        Me.Controls.Add(Me.Debug1)
        Me.Controls.Add(Me.Trace1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.sbrMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.Text = "Motif"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.sbrText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbrProgressBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbrRunningText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbrDebugMode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbrTraceMode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
