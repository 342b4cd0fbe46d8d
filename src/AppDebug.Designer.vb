Partial Class AppDebug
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

    Friend WithEvents picDebug As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AppDebug))
        Me.picDebug = New System.Windows.Forms.PictureBox()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'picDebug
        '
        Me.picDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picDebug.Image = CType(resources.GetObject("picDebug.Image"), System.Drawing.Image)
        Me.picDebug.Location = New System.Drawing.Point(0, 0)
        Me.picDebug.Name = "picDebug"
        Me.picDebug.Size = New System.Drawing.Size(28, 24)
        Me.picDebug.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picDebug.TabIndex = 0
        Me.picDebug.TabStop = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(24, 26)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ROSDebug
        '
        Me.Controls.Add(Me.picDebug)
        Me.Name = "ROSDebug"
        Me.Size = New System.Drawing.Size(28, 24)
        Me.ResumeLayout(False)

    End Sub

End Class
