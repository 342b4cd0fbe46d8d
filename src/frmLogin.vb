Imports System.IO
Imports MotifScore.Globals
Imports MotifScore.Utils.CommonRoutines

''' <summary>
''' The login: OK checks the pair with MData.VerifyUser, New User creates one, Connection... opens
''' the connection settings, which open first while there is no key file.
''' </summary>
Public Class frmLogin
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdNewUser As System.Windows.Forms.Button
    Friend WithEvents cmdConnection As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both boxes are filled from the saved settings, which cmdOK_Click updates after each
    ''' successful login, so a returning user only has to press OK.
    ''' </summary>
    Private Sub frmLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtUserName.Text = ApplicationGlobals.Settings.UserName
        txtPassword.Text = ApplicationGlobals.Settings.Password
    End Sub

    ''' <summary>
    ''' This runs once the window is visible, so while the key file that holds the connection string
    ''' is missing, the connection dialog opens over the login and is modal to it.
    ''' </summary>
    Private Sub frmLogin_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If Not File.Exists(ApplicationGlobals.KeyFile) Then cmdConnection.PerformClick()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim Gateway As MData = Nothing
        Dim ID As Integer

        ' Only the user name is checked for being blank; an empty password still goes to
        ' VerifyUser.
        If txtUserName.Text.Trim() = "" Then
            MessageBox.Show("Please enter a user name.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            Gateway = New MData
            ' On success the ID passed to VerifyUser becomes ApplicationGlobals.UserID, which
            ' frmProcess later hands to the allocation and progress queries.
            If Gateway.VerifyUser(txtUserName.Text, ID, txtPassword.Text) Then
                ApplicationGlobals.UserID = ID
                ApplicationGlobals.UserName = txtUserName.Text.Trim()
                ' The trimmed name, the password and the gateway's DataSource are saved together,
                ' so the next frmLogin_Load pre-fills the same pair.
                With ApplicationGlobals.Settings
                    .UserName = ApplicationGlobals.UserName
                    .Password = txtPassword.Text
                    .ServerName = Gateway.DataSource
                    .Save()
                End With
                ' DialogResult is set before Close so the caller of ShowDialog can tell a login
                ' from a cancel.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("The user name or password is not valid.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Connection and query errors go to ShowError and leave the dialog open for another
            ' try.
            ShowError(ex, Nothing, Nothing, "")
        Finally
            ' The gateway is disposed on every path, and the Nothing check covers a constructor
            ' that threw before Gateway was assigned.
            If Gateway IsNot Nothing Then Gateway.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A False from CreateUser is reported as a name already taken; the new user is not logged in,
    ''' so OK must still be pressed afterwards.
    ''' </summary>
    Private Sub cmdNewUser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNewUser.Click
        Dim Gateway As MData = Nothing
        Try
            Gateway = New MData
            If Gateway.CreateUser(txtUserName.Text, txtPassword.Text) Then
                MessageBox.Show("The user '" & txtUserName.Text.Trim() & "' has been created.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("The user name '" & txtUserName.Text.Trim() & "' is already taken.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        Finally
            If Gateway IsNot Nothing Then Gateway.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The connection dialog is disposed straight after it closes, because a form shown with
    ''' ShowDialog is not disposed when it closes.
    ''' </summary>
    Private Sub cmdConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConnection.Click
        Dim Connection As New frmConnection
        Connection.ShowDialog(Me)
        Connection.Dispose()
    End Sub

    ''' <summary>
    ''' The caller of ShowDialog receives Cancel here, which it can tell apart from the OK of a
    ''' successful login.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub InitializeComponent()
        Dim lblUserName As New System.Windows.Forms.Label
        Dim lblPassword As New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdNewUser = New System.Windows.Forms.Button
        Me.cmdConnection = New System.Windows.Forms.Button
        Me.SuspendLayout()
        lblUserName.Location = New System.Drawing.Point(12, 16)
        lblUserName.Size = New System.Drawing.Size(70, 16)
        lblUserName.Text = "&User Name"
        Me.txtUserName.Location = New System.Drawing.Point(88, 14)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(200, 20)
        lblPassword.Location = New System.Drawing.Point(12, 46)
        lblPassword.Size = New System.Drawing.Size(70, 16)
        lblPassword.Text = "&Password"
        Me.txtPassword.Location = New System.Drawing.Point(88, 44)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = "*"c
        Me.txtPassword.Size = New System.Drawing.Size(200, 20)
        Me.cmdOK.Location = New System.Drawing.Point(12, 80)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(66, 23)
        Me.cmdOK.Text = "OK"
        Me.cmdCancel.Location = New System.Drawing.Point(82, 80)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(66, 23)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdNewUser.Location = New System.Drawing.Point(152, 80)
        Me.cmdNewUser.Name = "cmdNewUser"
        Me.cmdNewUser.Size = New System.Drawing.Size(66, 23)
        Me.cmdNewUser.Text = "&New User"
        Me.cmdConnection.Location = New System.Drawing.Point(222, 80)
        Me.cmdConnection.Name = "cmdConnection"
        Me.cmdConnection.Size = New System.Drawing.Size(80, 23)
        Me.cmdConnection.Text = "&Connection..."
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(312, 116)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblUserName, Me.txtUserName, lblPassword, Me.txtPassword, Me.cmdOK, Me.cmdCancel, Me.cmdNewUser, Me.cmdConnection})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Login"
        Me.ResumeLayout(False)
    End Sub
End Class
