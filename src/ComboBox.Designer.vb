Partial Class ComboBox
    Inherits _UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Public WithEvents cboItems As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cboItems = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'cboItems
        '
        Me.cboItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboItems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboItems.Location = New System.Drawing.Point(0, 0)
        Me.cboItems.MaxDropDownItems = 40
        Me.cboItems.Name = "cboItems"
        Me.cboItems.Size = New System.Drawing.Size(216, 21)
        Me.cboItems.TabIndex = 0
        '
        'ComboBox
        '
        Me.Controls.Add(Me.cboItems)
        Me.Name = "ComboBox"
        Me.Size = New System.Drawing.Size(216, 24)
        Me.ResumeLayout(False)

    End Sub

End Class
