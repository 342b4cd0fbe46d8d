Partial Class _WinForms
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        '
        '_WinForms
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Name = "_WinForms"

    End Sub

End Class
