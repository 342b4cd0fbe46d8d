Imports System.IO

''' <summary>
''' New Set: a FASTA file and a description. OK returns Yes with FileName and Description set.
''' </summary>
Public Class frmNewData
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ofdData As System.Windows.Forms.OpenFileDialog

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The path is read from the text box and trimmed, so the caller gets whatever was last typed
    ''' or picked with Browse.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            Return txtFileName.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return txtDescription.Text.Trim()
        End Get
    End Property

    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        ' CheckFileExists makes the file dialog refuse a path that isn't there, but a typed path
        ' is only checked in cmdOK_Click.
        ofdData.CheckFileExists = True
        ofdData.Title = "Open the FASTA file..."
        If ofdData.ShowDialog(Me) = DialogResult.OK Then txtFileName.Text = ofdData.FileName
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The file check comes first, so with both fields wrong only the file message shows; an
        ' empty path also fails File.Exists.
        If Not File.Exists(FileName) Then
            MessageBox.Show("The file '" & FileName & "' does not exist.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf Description = "" Then
            MessageBox.Show("Please enter a description.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' Yes, not OK, marks a set ready to load; Cancel and closing the window give Cancel,
            ' so callers must test for Yes.
            Me.DialogResult = DialogResult.Yes
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub InitializeComponent()
        Dim lblFile As New System.Windows.Forms.Label
        Dim lblDescription As New System.Windows.Forms.Label
        Me.txtFileName = New System.Windows.Forms.TextBox
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ofdData = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        lblFile.Location = New System.Drawing.Point(8, 14)
        lblFile.Size = New System.Drawing.Size(72, 16)
        lblFile.Text = "FASTA &File"
        Me.txtFileName.Location = New System.Drawing.Point(84, 12)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(300, 20)
        Me.cmdBrowse.Location = New System.Drawing.Point(390, 10)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Text = "&Browse..."
        lblDescription.Location = New System.Drawing.Point(8, 44)
        lblDescription.Size = New System.Drawing.Size(72, 16)
        lblDescription.Text = "&Description"
        Me.txtDescription.Location = New System.Drawing.Point(84, 42)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(381, 20)
        Me.cmdOK.Location = New System.Drawing.Point(309, 76)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Text = "OK"
        Me.cmdCancel.Location = New System.Drawing.Point(390, 76)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Text = "Cancel"
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(474, 110)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblFile, Me.txtFileName, Me.cmdBrowse, lblDescription, Me.txtDescription, Me.cmdOK, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Set"
        Me.ResumeLayout(False)
    End Sub
End Class
