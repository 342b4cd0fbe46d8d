<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMotifScore
    Inherits _WinForms

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ctmFiles As System.Windows.Forms.ContextMenu
    Friend WithEvents dgData As FarPoint.Win.Spread.FpSpread
    Friend WithEvents dgData_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents mnuExportToExcel As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowser1 As FolderBrowser
    Friend WithEvents cmdFindMotif As System.Windows.Forms.Button
    Friend WithEvents chkProcessFlagged As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents sfdExport As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdCheckAll As System.Windows.Forms.Button
    Friend WithEvents mnuUploadMotif1Score As System.Windows.Forms.MenuItem
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents mnuUploadPost1Score As System.Windows.Forms.MenuItem
    Friend WithEvents ofdNew As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chkFlagged As System.Windows.Forms.CheckBox
    Friend WithEvents mnuUploadMotif2Score As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents mnuUploadMotif3Score As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUploadGap1Score As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUploadGap2Score As System.Windows.Forms.MenuItem
    Friend WithEvents txtData As System.Windows.Forms.TextBox
    Friend WithEvents cmdUncheckAll As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cboDataSet As ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents mnuUploadGap3Score As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMotifScore))
        Me.ctmFiles = New System.Windows.Forms.ContextMenu()
        Me.mnuUploadMotif1Score = New System.Windows.Forms.MenuItem()
        Me.mnuUploadPost1Score = New System.Windows.Forms.MenuItem()
        Me.mnuUploadMotif2Score = New System.Windows.Forms.MenuItem()
        Me.mnuUploadMotif3Score = New System.Windows.Forms.MenuItem()
        Me.mnuUploadGap1Score = New System.Windows.Forms.MenuItem()
        Me.mnuUploadGap2Score = New System.Windows.Forms.MenuItem()
        Me.mnuUploadGap3Score = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuExportToExcel = New System.Windows.Forms.MenuItem()
        Me.dgData = New FarPoint.Win.Spread.FpSpread()
        Me.dgData_Sheet1 = New FarPoint.Win.Spread.SheetView()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.sfdExport = New System.Windows.Forms.SaveFileDialog()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.cboDataSet = New ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.txtData = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkFlagged = New System.Windows.Forms.CheckBox()
        Me.cmdFindMotif = New System.Windows.Forms.Button()
        Me.chkProcessFlagged = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCheckAll = New System.Windows.Forms.Button()
        Me.cmdUncheckAll = New System.Windows.Forms.Button()
        Me.ofdNew = New System.Windows.Forms.OpenFileDialog()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.FolderBrowser1 = New FolderBrowser()
        CType(Me.dgData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgData_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ctmFiles
        '
        Me.ctmFiles.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuUploadMotif1Score, Me.mnuUploadPost1Score, Me.mnuUploadMotif2Score, Me.mnuUploadMotif3Score, Me.mnuUploadGap1Score, Me.mnuUploadGap2Score, Me.mnuUploadGap3Score, Me.MenuItem1, Me.mnuExportToExcel})
        '
        'mnuUploadMotif1Score
        '
        Me.mnuUploadMotif1Score.Index = 0
        Me.mnuUploadMotif1Score.Text = "Upload Motif-1 Score"
        Me.mnuUploadMotif1Score.Visible = False
        '
        'mnuUploadPost1Score
        '
        Me.mnuUploadPost1Score.Index = 1
        Me.mnuUploadPost1Score.Text = "Upload Motif-2 Score"
        Me.mnuUploadPost1Score.Visible = False
        '
        'mnuUploadMotif2Score
        '
        Me.mnuUploadMotif2Score.Index = 2
        Me.mnuUploadMotif2Score.Text = "Upload Motif-3 Score"
        Me.mnuUploadMotif2Score.Visible = False
        '
        'mnuUploadMotif3Score
        '
        Me.mnuUploadMotif3Score.Index = 3
        Me.mnuUploadMotif3Score.Text = "Upload Motif-4 Score"
        Me.mnuUploadMotif3Score.Visible = False
        '
        'mnuUploadGap1Score
        '
        Me.mnuUploadGap1Score.Index = 4
        Me.mnuUploadGap1Score.Text = "Upload Motif-1 ~Motif-2 Gap Score"
        Me.mnuUploadGap1Score.Visible = False
        '
        'mnuUploadGap2Score
        '
        Me.mnuUploadGap2Score.Index = 5
        Me.mnuUploadGap2Score.Text = "Upload Motif-2 ~ Motif-3 Gap Score"
        Me.mnuUploadGap2Score.Visible = False
        '
        'mnuUploadGap3Score
        '
        Me.mnuUploadGap3Score.Index = 6
        Me.mnuUploadGap3Score.Text = "Upload Motif-3 ~ Motif-4 Gap Score"
        Me.mnuUploadGap3Score.Visible = False
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 7
        Me.MenuItem1.Text = "-"
        '
        'mnuExportToExcel
        '
        Me.mnuExportToExcel.Index = 8
        Me.mnuExportToExcel.Text = "&Export to Excel..."
        '
        'dgData
        '
        Me.dgData.AllowUserFormulas = True
        Me.dgData.ContextMenu = Me.ctmFiles
        Me.dgData.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.dgData.Location = New System.Drawing.Point(4, 99)
        Me.dgData.Name = "dgData"
        Me.dgData.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.dgData_Sheet1})
        Me.dgData.Size = New System.Drawing.Size(976, 306)
        Me.dgData.TabIndex = 10
        Me.dgData.TabStrip.ActiveSheetTab.BackColor = System.Drawing.SystemColors.Highlight
        Me.dgData.TabStrip.ActiveSheetTab.ForeColor = System.Drawing.Color.White
        Me.dgData.TabStrip.DefaultSheetTab.BackColor = System.Drawing.SystemColors.Control
        Me.dgData.TabStrip.DefaultSheetTab.ForeColor = System.Drawing.Color.Black
        Me.dgData.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        '
        'dgData_Sheet1
        '
        Me.dgData_Sheet1.Reset()
        Me.dgData_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.dgData_Sheet1.ColumnCount = 15
        Me.dgData_Sheet1.RowCount = 100
        Me.dgData_Sheet1.ActiveSkin = FarPoint.Win.Spread.DefaultSkins.Classic2
        Me.dgData_Sheet1.ColumnHeader.DefaultStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(107, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(107, Byte), Integer))
        Me.dgData_Sheet1.ColumnHeader.DefaultStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.dgData_Sheet1.ColumnHeader.DefaultStyle.ForeColor = System.Drawing.Color.White
        Me.dgData_Sheet1.ColumnHeader.DefaultStyle.Parent = "HeaderDefault"
        Me.dgData_Sheet1.DefaultStyle.BackColor = System.Drawing.Color.White
        Me.dgData_Sheet1.DefaultStyle.ForeColor = System.Drawing.Color.Black
        Me.dgData_Sheet1.DefaultStyle.Parent = "DataAreaDefault"
        Me.dgData_Sheet1.RowHeader.Columns.Default.Resizable = False
        Me.dgData_Sheet1.RowHeader.DefaultStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(107, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(107, Byte), Integer))
        Me.dgData_Sheet1.RowHeader.DefaultStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.dgData_Sheet1.RowHeader.DefaultStyle.ForeColor = System.Drawing.Color.White
        Me.dgData_Sheet1.RowHeader.DefaultStyle.Parent = "HeaderDefault"
        Me.dgData_Sheet1.SheetCornerStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(107, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(107, Byte), Integer))
        Me.dgData_Sheet1.SheetCornerStyle.ForeColor = System.Drawing.Color.White
        Me.dgData_Sheet1.SheetCornerStyle.Parent = "HeaderDefault"
        Me.dgData_Sheet1.SheetName = "Sheet1"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(902, 606)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.TabIndex = 16
        Me.cmdClose.Text = "&Close"
        '
        'cmdSave
        '
        Me.cmdSave.Enabled = False
        Me.cmdSave.Location = New System.Drawing.Point(820, 606)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.TabIndex = 15
        Me.cmdSave.Text = "&Save"
        Me.ToolTip1.SetToolTip(Me.cmdSave, "Save changes like the Scores or Flags")
        '
        'cmdNew
        '
        Me.cmdNew.Location = New System.Drawing.Point(738, 606)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.TabIndex = 14
        Me.cmdNew.Text = "&New Set"
        Me.ToolTip1.SetToolTip(Me.cmdNew, "Click to Create a New set of data.")
        '
        'cboDataSet
        '
        Me.cboDataSet.DataSource = Nothing
        Me.cboDataSet.DisplayMember = "DataItem"
        Me.cboDataSet.DrawMode = System.Windows.Forms.DrawMode.Normal
        Me.cboDataSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDataSet.Location = New System.Drawing.Point(68, 12)
        Me.cboDataSet.Name = "cboDataSet"
        Me.cboDataSet.SelectedIndex = -1
        Me.cboDataSet.SelectedItem = Nothing
        Me.cboDataSet.SelectedText = ""
        Me.cboDataSet.SelectedValue = Nothing
        Me.cboDataSet.Size = New System.Drawing.Size(468, 20)
        Me.cboDataSet.SuppressSelectedIndexChanged = False
        Me.cboDataSet.TabIndex = 1
        Me.cboDataSet.ValueMember = "DataValue"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Data Se&t"
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Location = New System.Drawing.Point(682, 46)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.TabIndex = 7
        Me.cmdRefresh.Text = "&Refresh"
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Reload the data from the database.")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Descri&ption"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(68, 40)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(210, 20)
        Me.txtDescription.TabIndex = 3
        Me.txtDescription.Text = ""
        '
        'txtData
        '
        Me.txtData.Location = New System.Drawing.Point(340, 40)
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(188, 20)
        Me.txtData.TabIndex = 5
        Me.txtData.Text = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(301, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Da&ta"
        '
        'chkFlagged
        '
        Me.chkFlagged.Location = New System.Drawing.Point(548, 40)
        Me.chkFlagged.Name = "chkFlagged"
        Me.chkFlagged.Size = New System.Drawing.Size(64, 24)
        Me.chkFlagged.TabIndex = 6
        Me.chkFlagged.Text = "Flagged"
        '
        'cmdFindMotif
        '
        Me.cmdFindMotif.Enabled = False
        Me.cmdFindMotif.Location = New System.Drawing.Point(4, 614)
        Me.cmdFindMotif.Name = "cmdFindMotif"
        Me.cmdFindMotif.Size = New System.Drawing.Size(110, 23)
        Me.cmdFindMotif.TabIndex = 12
        Me.cmdFindMotif.Text = "Find Motif(s)"
        Me.ToolTip1.SetToolTip(Me.cmdFindMotif, "Use this button to Find the Top 10 motif combination(s)")
        '
        'chkProcessFlagged
        '
        Me.chkProcessFlagged.Checked = True
        Me.chkProcessFlagged.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkProcessFlagged.Location = New System.Drawing.Point(120, 614)
        Me.chkProcessFlagged.Name = "chkProcessFlagged"
        Me.chkProcessFlagged.Size = New System.Drawing.Size(112, 24)
        Me.chkProcessFlagged.TabIndex = 13
        Me.chkProcessFlagged.Text = "Process Flagged"
        Me.ToolTip1.SetToolTip(Me.chkProcessFlagged, "Checking this option will Process only those records which are Flagged")
        '
        'cmdCheckAll
        '
        Me.cmdCheckAll.Location = New System.Drawing.Point(6, 71)
        Me.cmdCheckAll.Name = "cmdCheckAll"
        Me.cmdCheckAll.TabIndex = 8
        Me.cmdCheckAll.Text = "Check All"
        Me.ToolTip1.SetToolTip(Me.cmdCheckAll, "Click to Check all the rows")
        '
        'cmdUncheckAll
        '
        Me.cmdUncheckAll.Location = New System.Drawing.Point(92, 71)
        Me.cmdUncheckAll.Name = "cmdUncheckAll"
        Me.cmdUncheckAll.TabIndex = 9
        Me.cmdUncheckAll.Text = "Uncheck All"
        Me.ToolTip1.SetToolTip(Me.cmdUncheckAll, "Click to Uncheck all the rows")
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(543, 7)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(537, 35)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Tip : Right Click on the Worksheet for more options (Export or Import the scores)" & _
        ". You can copy paste data from Excel as Tab seperated and upload them. Some samp" & _
        "les files are included in the Scores folder."
        '
        'FolderBrowser1
        '
        Me.FolderBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.FolderBrowser1.Name = "FolderBrowser1"
        Me.FolderBrowser1.Size = New System.Drawing.Size(16, 12)
        Me.FolderBrowser1.TabIndex = 18
        '
        'frmMotifScore
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1058, 644)
        Me.Controls.Add(Me.FolderBrowser1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmdUncheckAll)
        Me.Controls.Add(Me.cmdCheckAll)
        Me.Controls.Add(Me.chkProcessFlagged)
        Me.Controls.Add(Me.txtData)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkFlagged)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cboDataSet)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cmdFindMotif)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.dgData)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMotifScore"
        Me.ShowInTaskbar = False
        Me.Text = "Motif Score"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.dgData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgData_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
