Partial Class frmErrorMessage
    Inherits _WinForms

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lvProperties As System.Windows.Forms.ListView
    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdShowDetails As System.Windows.Forms.Button
    Friend WithEvents picError As System.Windows.Forms.PictureBox

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmErrorMessage))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lvProperties = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.lblError = New System.Windows.Forms.Label
        Me.cmdShowDetails = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.picError = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(624, 248)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 24)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'lvProperties
        '
        Me.lvProperties.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvProperties.FullRowSelect = True
        Me.lvProperties.Location = New System.Drawing.Point(8, 24)
        Me.lvProperties.Name = "lvProperties"
        Me.lvProperties.Size = New System.Drawing.Size(704, 215)
        Me.lvProperties.TabIndex = 3
        Me.lvProperties.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Property"
        Me.ColumnHeader1.Width = 120
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Value"
        Me.ColumnHeader2.Width = 2500
        '
        'lblError
        '
        Me.lblError.AutoSize = True
        Me.lblError.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblError.ForeColor = System.Drawing.Color.Red
        Me.lblError.Location = New System.Drawing.Point(9, 8)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(298, 16)
        Me.lblError.TabIndex = 0
        Me.lblError.Text = "An Application Error has occurred. Details shown below."
        '
        'cmdShowDetails
        '
        Me.cmdShowDetails.Location = New System.Drawing.Point(527, 248)
        Me.cmdShowDetails.Name = "cmdShowDetails"
        Me.cmdShowDetails.Size = New System.Drawing.Size(90, 24)
        Me.cmdShowDetails.TabIndex = 4
        Me.cmdShowDetails.Text = "Show &Details"
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.ForeColor = System.Drawing.Color.Red
        Me.lblMessage.Location = New System.Drawing.Point(56, 8)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(656, 64)
        Me.lblMessage.TabIndex = 5
        '
        'picError
        '
        Me.picError.Image = CType(resources.GetObject("picError.Image"), System.Drawing.Image)
        Me.picError.Location = New System.Drawing.Point(13, 10)
        Me.picError.Name = "picError"
        Me.picError.Size = New System.Drawing.Size(27, 22)
        Me.picError.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picError.TabIndex = 6
        Me.picError.TabStop = False
        '
        'frmErrorMessage
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(722, 280)
        Me.Controls.Add(Me.cmdShowDetails)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.lvProperties)
        Me.Controls.Add(Me.picError)
        Me.Controls.Add(Me.lblMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmErrorMessage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Application Error"
        Me.ResumeLayout(False)

    End Sub

End Class
