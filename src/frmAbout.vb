Imports MotifScore.Globals

''' <summary>
''' Help > About: the assembly's details from ApplicationGlobals.AssemblyInfo.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lvDetails As System.Windows.Forms.ListView
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each AddDetail call adds one list row, so the rows appear in this call order with Title
        ' first, and the window caption uses the same Title.
        With ApplicationGlobals.AssemblyInfo
            Me.Text = "About " & .Title
            AddDetail("Title", .Title)
            AddDetail("Version", .Version)
            AddDetail("Description", .Description)
            AddDetail("Company", .Company)
            AddDetail("Product", .Product)
            AddDetail("Copyright", .Copyright)
            AddDetail("Trademark", .Trademark)
            AddDetail("Runtime Version", .ImageRuntimeVersion)
            AddDetail("Excel Version", .ExcelVersion)
        End With
    End Sub

    ''' <summary>
    ''' The name becomes the item in the "Item" column and the value its sub-item, which shows in
    ''' the "Value" column because the list is in Details view.
    ''' </summary>
    Private Sub AddDetail(ByVal Name As String, ByVal Value As String)
        lvDetails.Items.Add(Name).SubItems.Add(Value)
    End Sub

    ''' <summary>
    ''' cmdOK also carries DialogResult OK, so a modal About box closes on the click even without
    ''' this handler; Close covers a form shown modelessly.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub InitializeComponent()
        Me.lvDetails = New System.Windows.Forms.ListView
        Me.cmdOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Me.lvDetails.Columns.Add("Item", 110)
        Me.lvDetails.Columns.Add("Value", 300)
        Me.lvDetails.FullRowSelect = True
        Me.lvDetails.Location = New System.Drawing.Point(8, 8)
        Me.lvDetails.Name = "lvDetails"
        Me.lvDetails.Size = New System.Drawing.Size(424, 200)
        Me.lvDetails.View = System.Windows.Forms.View.Details
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(357, 216)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Text = "OK"
        Me.AcceptButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(440, 248)
        Me.Controls.Add(Me.lvDetails)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub
End Class
