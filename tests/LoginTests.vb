Imports MotifScore
Imports MotifScore.Globals

''' <summary>The login dialog and the connection settings, through their own handlers.</summary>
Public Class LoginTests

    Public Sub New()
        Db.Fresh()
    End Sub

    ''' <summary>
    ''' The dialog is shown modelessly so that its fields can be filled and its handlers called
    ''' while it stays open.
    ''' </summary>
    Private Shared Function Login(ByVal UserName As String, ByVal Password As String) As frmLogin
        Dim Dialog As New frmLogin
        Dialog.Show()
        CType(Member(Dialog, "txtUserName"), TextBox).Text = UserName
        CType(Member(Dialog, "txtPassword"), TextBox).Text = Password
        Return Dialog
    End Function

    <Fact>
    Public Sub Login_AKnownUserGetsIn_AndTheNameComesBackAtTheNextStart()
        Db.LogIn("ann", "pw")
        ' Zeroed first so that the check after the dialog proves cmdOK_Click set the logged-in
        ' user.
        ApplicationGlobals.UserID = 0
        Ui.Run(Sub()
                   Dim Dialog As frmLogin = Login("ann", "pw")
                   Click(Dialog, "cmdOK_Click")
                   Assert.Equal(DialogResult.OK, Dialog.DialogResult)
               End Sub)
        Assert.Equal(CInt(Db.Scalar("SELECT user_id FROM users")), ApplicationGlobals.UserID)
        ' A fresh Settings reads back the name, password and server that the successful login
        ' saved.
        Dim NextStart As New Settings
        Assert.Equal("ann", NextStart.UserName)
        Assert.Equal("pw", NextStart.Password)
        Assert.Equal(Db.Server, NextStart.ServerName)
    End Sub

    <Fact>
    Public Sub Login_AWrongPasswordAndAnEmptyNameAreRefused()
        Db.LogIn("ann", "pw")
        Ui.Run(Sub()
                   Dim Dialog As frmLogin = Login("ann", "wrong")
                   ' The two refusals each raise one message.
                   Ui.Expect(Reply(DialogResult.OK), Reply(DialogResult.OK))
                   Click(Dialog, "cmdOK_Click")
                   Assert.Contains("not valid", LastSeen)
                   ' A name of a single space is refused as if empty, and the dialog stays open
                   ' after both refusals.
                   CType(Member(Dialog, "txtUserName"), TextBox).Text = " "
                   Click(Dialog, "cmdOK_Click")
                   Assert.Contains("enter a user name", LastSeen)
                   Assert.True(Dialog.Visible)
                   Dialog.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub NewUser_CreatesAUserOnceAndRefusesTheSameNameAgain()
        Ui.Run(Sub()
                   Dim Dialog As frmLogin = Login("bob", "pw")
                   Ui.Expect(Reply(DialogResult.OK), Reply(DialogResult.OK))
                   ' The first click creates bob. The second reports the name as taken, and the
                   ' count below shows one row.
                   Click(Dialog, "cmdNewUser_Click")
                   Assert.Contains("has been created", LastSeen)
                   Click(Dialog, "cmdNewUser_Click")
                   Assert.Contains("already taken", LastSeen)
                   Dialog.Dispose()
               End Sub)
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM users WHERE user_name = 'bob'")))
    End Sub

    <Fact>
    Public Sub Login_OpensConnectionSettingsByItsButtonAndFirstWhileThereIsNoKeyFile()
        Ui.Run(Sub()
                   Dim Dialog As frmLogin = Login("ann", "pw")
                   ' The Connection button opens frmConnection. It is cancelled here, so nothing
                   ' changes.
                   Ui.Expect(Sub(f As Form)
                                 Assert.IsType(Of frmConnection)(f)
                                 f.DialogResult = DialogResult.Cancel
                             End Sub)
                   Click(Dialog, "cmdConnection_Click")
                   Dialog.Dispose()
                   ' Once the key file is gone, a new login dialog opens the connection settings
                   ' before anything else, and the second message seen starts "Connection
                   ' Settings".
                   File.Delete(ApplicationGlobals.KeyFile)
                   Ui.Expect(Reply(DialogResult.Cancel), Reply(DialogResult.Cancel))
                   Dialog = New frmLogin
                   Dialog.ShowDialog()
                   Assert.StartsWith("Connection Settings", Seen(2))
               End Sub)
    End Sub

    ''' <summary>
    ''' Fills frmConnection for user-name-and-password security. Only the password varies between
    ''' tests, so the same helper builds a failing and a succeeding connection.
    ''' </summary>
    Private Shared Function Settings(ByVal Password As String) As frmConnection
        Dim Dialog As New frmConnection
        Dialog.Show()
        CType(Member(Dialog, "optUserNamePWD"), RadioButton).Checked = True
        CType(Member(Dialog, "txtServerName"), TextBox).Text = Db.Server
        CType(Member(Dialog, "txtUserName"), TextBox).Text = "sa"
        CType(Member(Dialog, "txtPassword"), TextBox).Text = Password
        CType(Member(Dialog, "txtDatabase"), TextBox).Text = Db.Name
        Return Dialog
    End Function

    <Fact>
    Public Sub TestConnection_SucceedsAndWritesTheKeyFile_OrSaysItFailed()
        ' Deleting the key file first lets the test show that a failed connection test writes no
        ' file.
        File.Delete(ApplicationGlobals.KeyFile)
        Ui.Run(Sub()
                   Dim Dialog As frmConnection = Settings("wrong")
                   Ui.Expect(Reply(DialogResult.OK), Reply(DialogResult.OK))
                   Click(Dialog, "cmdTestConnection_Click")
                   Assert.Contains("The Connection Failed!", LastSeen)
                   ' After a failure the OK button stays disabled and no key file appears.
                   Assert.False(CType(Member(Dialog, "cmdOK"), Button).Enabled)
                   Assert.False(File.Exists(ApplicationGlobals.KeyFile))
                   CType(Member(Dialog, "txtPassword"), TextBox).Text = Db.Password
                   Ui.Expect(Reply(DialogResult.Yes))
                   ' On success the dialog's result becomes Yes. The key file written then names
                   ' the database as Initial Catalog and works for TestConnection.
                   Click(Dialog, "cmdTestConnection_Click")
                   Assert.Contains("succeeded", LastSeen)
                   Assert.Equal(DialogResult.Yes, Dialog.DialogResult)
               End Sub)
        Assert.Contains("Initial Catalog=" & Db.Name, File.ReadAllText(ApplicationGlobals.KeyFile))
        Assert.Equal(MotifScore.DAL.Connections.ConnectionStatus.Success, MotifScore.DAL.Connections.MOTIF_DB.TestConnection())
    End Sub

    <Fact>
    Public Sub Security_IntegratedClearsAndDisablesTheLogin_AUserNameAndPasswordEnablesIt()
        Ui.Run(Sub()
                   Dim Dialog As frmConnection = Settings("pw")
                   Dim User As TextBox = CType(Member(Dialog, "txtUserName"), TextBox)
                   ' Choosing integrated security clears and disables the user name. Choosing user
                   ' name and password again enables both the user name and the password box.
                   CType(Member(Dialog, "optNT"), RadioButton).Checked = True
                   Assert.Equal("", User.Text)
                   Assert.False(User.Enabled)
                   CType(Member(Dialog, "optUserNamePWD"), RadioButton).Checked = True
                   Assert.True(User.Enabled)
                   Assert.True(CType(Member(Dialog, "txtPassword"), TextBox).Enabled)
                   Dialog.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub InstallDatabase_LeavesTheScriptsWhenMasterRefuses_ElseRunsTheBatchIntoANewDatabase()
        ' The target database is dropped through master first, so the install below must create
        ' it.
        Db.Exec("DROP DATABASE IF EXISTS motifinst", "master")
        ' A successful install deletes these scripts from the program folder (motif_data.sql is
        ' checked below), so they are copied to the temp folder and restored in Finally.
        Dim Kept() As String = {"MotifObj.sql", "motif_data_header.sql", "motif_data.sql"}
        Dim Folder As String = Application.StartupPath
        ' Answers the database-name prompt with "MotifInst" and presses its OK button; the name
        ' comes back upper-cased as MOTIFINST.
        Dim Answer As Action(Of Form) = Sub(f As Form)
                                            Ui.Controls(f).OfType(Of TextBox)().First().Text = "MotifInst"
                                            Ui.Controls(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                                        End Sub
        For Each f As String In Kept
            File.Copy(Path.Combine(Folder, f), Path.Combine(Path.GetTempPath(), f), True)
        Next
        Try
            Dim Result As DialogResult
            Ui.Run(Sub()
                       Dim Dialog As frmConnection = Settings("wrong")
                       Ui.Expect(Answer, Reply(DialogResult.OK), Reply(DialogResult.OK))
                       Click(Dialog, "cmdInstallDatabase_Click")
                       ' Even though master refuses the login, the generated MotifDB.Sql already
                       ' names [MOTIFINST] and Install.Bat already lists the scripts. Both stay on
                       ' disk.
                       Assert.Contains("Unable to connect to the 'MASTER' database", LastSeen)
                       Assert.Contains("[MOTIFINST]", File.ReadAllText(Path.Combine(Folder, "MotifDB.Sql")))
                       Assert.Contains("motif_data_header.sql", File.ReadAllText(Path.Combine(Folder, "Install.Bat")))
                       CType(Member(Dialog, "txtPassword"), TextBox).Text = Db.Password
                       Ui.Expect(Answer, Reply(DialogResult.Yes), Reply(DialogResult.Yes))
                       Click(Dialog, "cmdInstallDatabase_Click")
                       Result = Dialog.DialogResult
                       Dialog.Dispose()
                   End Sub)
            ' The right password yields Yes and a key file pointing at MOTIFINST. Install.Bat and
            ' the scripts are removed, and the log records "Finished.".
            Assert.Equal(DialogResult.Yes, Result)
            Assert.Contains("Initial Catalog=MOTIFINST;", File.ReadAllText(ApplicationGlobals.KeyFile))
            Assert.False(File.Exists(Path.Combine(Folder, "Install.Bat")))
            Assert.False(File.Exists(Path.Combine(Folder, "motif_data.sql")))
            Assert.Contains("Finished.", File.ReadAllText(Path.Combine(Folder, "motifinstall.log")))
            Dim Gateway As New MData
            ' The installed database holds one data set with one flagged row among three.
            Assert.Equal(1, Gateway.GetMotifDataHeader().Rows.Count)
            Assert.Equal(1, Gateway.GetDataRowCount(1, True))
            Assert.Equal(3, Gateway.GetDataRowCount(1, False))
            Gateway.Dispose()
        Finally
            For Each f As String In Kept
                File.Copy(Path.Combine(Path.GetTempPath(), f), Path.Combine(Folder, f), True)
            Next
            ' The key file is rewritten whatever happened, so later tests connect to their own
            ' database again.
            File.WriteAllText(ApplicationGlobals.KeyFile, Db.ConnectionString())
        End Try
    End Sub

End Class
