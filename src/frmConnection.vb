' Lets the user choose a SQL Server, an authentication mode and a database, checks the choice by
' opening a connection, and saves the working connection string to ApplicationGlobals.KeyFile. One
' flag, ConnectionSucceeded, is cleared by every input change. It is set only after a verified
' connection or an install run, and it decides whether OK is enabled. TestConnection builds the
' connection string from the controls and serves both the test button and the install button,
' which connects to master to learn its data folder. The install path writes a SQL script and a
' batch of osql and bcp commands beside the executable, can run the batch, then replays the test
' click.
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports MotifScore.Utils.CommonRoutines
Imports MotifScore.Globals
Imports System.Text
Imports System.IO
Public Class frmConnection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True only after a successful test or install and before the next input change; the test
    ''' handler copies it to cmdOK.Enabled when it finishes.
    ''' </summary>
    Private ConnectionSucceeded As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Form-level Events "

    Private Sub txtServerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtServerName.TextChanged
        ConnectionSucceeded = False
    End Sub

    ''' <summary>
    ''' Under Windows authentication the credential boxes are blanked and disabled, so
    ''' TestConnection and the install batch ignore them; the blanking also fires their TextChanged
    ''' handlers.
    ''' </summary>
    Private Sub optNT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNT.CheckedChanged
        ConnectionSucceeded = False
        Me.txtUserName.Text = ""
        Me.txtPassword.Text = ""
        Me.txtUserName.Enabled = False
        Me.txtPassword.Enabled = False
    End Sub

    ''' <summary>
    ''' Only re-enables the boxes; values blanked when Windows authentication was chosen stay empty.
    ''' </summary>
    Private Sub optUserNamePWD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optUserNamePWD.CheckedChanged
        ConnectionSucceeded = False
        Me.txtUserName.Enabled = True
        Me.txtPassword.Enabled = True
    End Sub

    Private Sub txtUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUserName.TextChanged
        ConnectionSucceeded = False
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        ConnectionSucceeded = False
    End Sub

    Private Sub txtDatabase_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatabase.TextChanged
        ConnectionSucceeded = False
    End Sub


    ''' <summary>
    ''' Verifies the typed database and, if the user confirms, overwrites the key file with the
    ''' verified string and clicks OK to close with DialogResult.Yes; otherwise OK ends up disabled.
    ''' </summary>
    Private Sub cmdTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestConnection.Click
        ConnectionSucceeded = False
        Dim sw As StreamWriter
        Dim ConnectionString As String
        Dim ex As Exception
        Dim txtmessages As TextBox
        Dim lblMessages As Label

        Try
            Me.Cursor = Cursors.WaitCursor

            ' TestConnection fills ConnectionString through its ByRef argument only when the
            ' connection opened, so the value saved below is the one just verified.
            If (TestConnection(txtDatabase.Text.Trim(), ConnectionString)) Then
                If (MessageBox.Show("The Connection succeeded! Do you want to use this connection?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
                    ' write the connection string to the key file...
                    sw = New System.IO.StreamWriter(ApplicationGlobals.KeyFile)
                    ' A StreamWriter opened on a path overwrites rather than appends, so the key
                    ' file holds only this one line.
                    sw.WriteLine(ConnectionString)
                    sw.Close()

                    ConnectionSucceeded = True
                    ' The flag is set before the click so the OK path sees the success; OK is
                    ' enabled first, since a click on a disabled button does nothing.
                    cmdOK.Enabled = True
                    cmdOK.PerformClick()
                End If
            Else
                ' An exception inside TestConnection has already been shown through ShowError, so
                ' a refused connection can produce two messages.
                MessageBox.Show("The Connection Failed!", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex
            Me.Cursor = Cursors.Default
            lblMessages = Nothing : txtmessages = Nothing
            ShowError(ex, lblMessages, txtmessages, "")
        End Try

        Me.Cursor = Cursors.Default
        ' Because cmdOK_Click clears the flag, after the success path has clicked OK this disables
        ' the button again while the form closes.
        cmdOK.Enabled = ConnectionSucceeded
    End Sub

    ''' <summary>
    ''' Reports DialogResult.Yes to the code that showed the dialog.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ConnectionSucceeded = False
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ConnectionSucceeded = False
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Asks for a database name (default MOTIF, trimmed and upper-cased), reads master's data
    ''' folder, writes MotifDB.Sql to create the database there, and writes Install.Bat to run that
    ''' script on master, run motifobj.sql on the new database and bulk-load two tables. The batch
    ''' names its files without a folder, so they resolve against the directory cmd runs in.
    ''' </summary>
    Private Sub cmdInstallDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInstallDatabase.Click
        Dim Result As Boolean
        Dim sw As StreamWriter
        Dim sDatabasePath, sPWD As String
        Dim pBatch As Process

        Dim DatabaseName As String = "MOTIF"
        Dim ex As Exception
        Dim txtmessages As TextBox
        Dim lblMessages As Label

        Dim ApplicationPath As String = Application.StartupPath & "\"
        Dim strBuilder As New StringBuilder()

        Try
            ' InputBox returns an empty string when cancelled, so Cancel and a blank name both
            ' leave at the next line.
            DatabaseName = InputBox("Do you wish to create new database and importa the data?. This database will automatically be used for this application.", "Confirm", DatabaseName).Trim().ToUpper()
            If (DatabaseName = "") Then Exit Sub
            Application.DoEvents()

            ' Holds the -U and -P flags with surrounding spaces for osql and bcp; under Windows
            ' authentication it stays Nothing and the batch lines use -E or -T instead.
            If (optUserNamePWD.Checked) Then
                sPWD = " -U " & txtUserName.Text.Trim() & " -P " & txtPassword.Text.Trim() & " "
            End If
            ' Result is checked only after both files are written, so a failed master connection
            ' still leaves them for manual use; sDatabasePath then stays Nothing and the script's
            ' file names have no folder, e.g. MOTIF_DATA.MDF.
            Result = Me.TestConnection("MASTER", , sDatabasePath)

            ' Doubling ] keeps the name valid inside [ ] and doubling ' keeps it valid inside
            ' N'...' literals, e.g. O'NEIL gives N'O''NEIL_DATA'.
            Dim sqlIdentifierName As String = DatabaseName.Replace("]", "]]")
            Dim sqlLiteralName As String = DatabaseName.Replace("'", "''")

            sw = New StreamWriter(ApplicationPath & "MotifDB.Sql")
            ' For MOTIF and folder C:\Data\ this yields CREATE DATABASE [MOTIF] ON (NAME =
            ' N'MOTIF_DATA', FILENAME = N'C:\Data\MOTIF_DATA.MDF' ...) with MOTIF_LOG.LDF beside
            ' it.
            With (strBuilder)
                .Append("CREATE DATABASE [")
                .Append(sqlIdentifierName)
                .Append("]  ON (NAME = N'")
                .Append(sqlLiteralName)
                .Append("_DATA', FILENAME = N'")
                .Append(sDatabasePath)
                .Append(sqlLiteralName)
                .Append("_DATA.MDF' , SIZE = 100, FILEGROWTH = 10%) LOG ON (NAME = N'")
                .Append(sqlLiteralName)
                .Append("_LOG', FILENAME = N'")
                .Append(sDatabasePath)
                .Append(sqlLiteralName)
                .Append("_LOG.LDF' , SIZE = 100, FILEGROWTH = 10%)")
            End With
            sw.WriteLine(strBuilder.ToString())
            ' GO ends the batch so osql sends the statement.
            sw.WriteLine("GO")
            sw.Close()


            ' Each command is written in two forms, one per authentication mode: osql takes -E and
            ' bcp takes -T for Windows authentication; otherwise both take the sPWD flags.
            sw = New StreamWriter(ApplicationPath & "Install.Bat")
            If (optNT.Checked) Then ' Use the TRUSTED connection NT security. 
                sw.WriteLine("osql -E -S """ & txtServerName.Text & """ -d ""master"" -i ""motifdb.sql"" -o ""motifinstall.log"" -n")
            Else
                sw.WriteLine("osql " & sPWD & " -S """ & txtServerName.Text & """ -d ""master"" -i ""motifdb.sql"" -o ""motifinstall.log"" -n")
            End If

            If (optNT.Checked) Then ' Use the TRUSTED connection NT security. 
                sw.WriteLine("osql -E -S """ & txtServerName.Text & """ -d """ & DatabaseName & """ -i ""motifobj.sql"" -o ""motifinstall.log"" -n")
            Else
                sw.WriteLine("osql " & sPWD & " -S """ & txtServerName.Text & """ -d """ & DatabaseName & """ -i ""motifobj.sql"" -o ""motifinstall.log"" -n")
            End If

            If (optNT.Checked) Then
                ' bcp -n reads the data file in native format, and -e writes rows that fail to
                ' load to a per-table error log.
                sw.WriteLine("bcp  """ & DatabaseName & ".dbo.motif_data_header"" in ""motif_data_header.sql"" -S """ & txtServerName.Text & """ -T -n -e ""motif_data_header.log""")
            Else
                sw.WriteLine("bcp  """ & DatabaseName & ".dbo.motif_data_header"" in ""motif_data_header.sql"" -S """ & txtServerName.Text & """" & sPWD & " -n -e ""motif_data_header.log""")
            End If
            If (optNT.Checked) Then
                sw.WriteLine("bcp  """ & DatabaseName & ".dbo.motif_data"" in ""motif_data.sql"" -S """ & txtServerName.Text & """ -T -n -e ""motif_data.log""")
            Else
                sw.WriteLine("bcp  """ & DatabaseName & ".dbo.motif_data"" in ""motif_data.sql"" -S """ & txtServerName.Text & """" & sPWD & " -n -e ""motif_data.log""")
            End If

            If Not (Debugger.IsAttached) Then ' In DEBUG MODE, the file is not deleted.
                sw.WriteLine("del motif_data.sql")
                sw.WriteLine("del motif_data_header.sql")
                sw.WriteLine("del MotifObj.sql")
                sw.WriteLine("del MotifDB.Sql")
                sw.WriteLine("del Install.bat")
            End If
            ' Exit ends cmd, which lets pBatch.HasExited turn true below.
            sw.WriteLine("Exit")
            sw.Close()

            ' The script and batch stay on disk here, so the message can point the user to them.
            If Not (Result) Then
                System.Windows.Forms.MessageBox.Show("Unable to connect to the 'MASTER' database. The database setup will fail if you continue." & vbCrLf & _
                "The file(s) needed to continue the database setup has been created. You can manually modify them and Install the database." & _
                "", "Connection Failed", MessageBoxButtons.OK)
                Exit Sub
            End If


            If (MessageBox.Show("The Installer is ready! Do you want to Install the database now?. " & vbCrLf & "A seperate process will start. Wait for it to complete before attempting to Login.", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
                ' The batch file is handed to the command interpreter, as the Windows shell does; Mono
                ' starts only programs, not documents.
                pBatch = Process.Start("cmd", "/c """ & ApplicationPath & "Install.Bat""")
                ' Polling on the UI thread keeps the form from repainting or responding until the
                ' batch finishes.
                While Not (pBatch.HasExited)
                    System.Threading.Thread.Sleep(1000) ' Wait for the Application to exit.
                End While
            End If
            ' Setting the box fires txtDatabase_TextChanged, which clears the flag before it is
            ' set on the next line.
            txtDatabase.Text = DatabaseName
            ConnectionSucceeded = True
            cmdOK.Enabled = ConnectionSucceeded
            ' The test click verifies the new database and, once the user confirms, saves the key
            ' file and closes the dialog through OK.
            cmdTestConnection.PerformClick()
            cmdOK.PerformClick()

        Catch ex
            lblMessages = Nothing : txtmessages = Nothing
            ShowError(ex, lblMessages, txtmessages, "")
        End Try
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Builds either Integrated Security=SSPI or User ID and PASSWORD, then Initial Catalog and
    ''' Data Source, and opens a connection. Returns True and passes the string back only when the
    ''' connection reached the Open state; any exception is shown and the result stays False.
    ''' Against master it also returns the folder of master's data file.
    ''' </summary>
    Private Function TestConnection(ByVal Database As String, Optional ByRef ConnectionString As String = "", Optional ByRef DatabasePath As String = "") As Boolean
        Dim theConnection As SqlConnection
        Dim sb As New StringBuilder()
        Dim bOpened As Boolean
        Dim sPath As String = ""

        Try
            With (sb)
                If (optNT.Checked) Then
                    .Append("Integrated Security=SSPI;")
                Else
                    .Append("User ID=")
                    .Append(txtUserName.Text)
                    .Append(";PASSWORD=")
                    .Append(txtPassword.Text)
                    .Append(";")
                End If

                .Append("Initial Catalog=")
                .Append(Database.Trim())
                .Append(";")

                .Append("Data Source=")
                .Append(txtServerName.Text.Trim())
                .Append(";")

            End With
            theConnection = New SqlConnection(sb.ToString())
            theConnection.Open()
            ' The comparison is upper-cased, so master in any case also reads the folder.
            If Database.ToUpper() = "MASTER" Then
                Dim dt As New DataTable
                ' In sysdatabases, FILENAME is the full path of the database's primary data file.
                Dim daMaster As New SqlDataAdapter(New SqlCommand("SELECT FILENAME FROM [MASTER].[DBO].[SYSDATABASES] WITH (NOLOCK) WHERE NAME = 'MASTER'"))
                daMaster.SelectCommand.CommandType = CommandType.Text
                daMaster.SelectCommand.CommandTimeout = 6000
                daMaster.SelectCommand.Connection = theConnection
                With (daMaster)
                    .Fill(dt)
                    .Dispose()
                End With
                If (dt.Rows.Count > 0) Then
                    sPath = CStr(dt.Rows(0)("FILENAME"))
                    ' Keeps everything through the last backslash, e.g. C:\Data\master.mdf gives
                    ' C:\Data\; with no backslash, LastIndexOf returns -1 and the result is empty.
                    DatabasePath = sPath.Substring(0, sPath.LastIndexOf("\") + 1)
                End If
            End If

            If (theConnection.State = ConnectionState.Open) Then
                theConnection.Close()
                ConnectionString = sb.ToString()
                bOpened = True
            Else
                bOpened = False
            End If

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ShowError(ex, Nothing, Nothing, "")
        Finally
            ' Nothing when the connection string itself was refused.
            If Not theConnection Is Nothing Then theConnection.Dispose()
        End Try
        ' bOpened is still False when an exception skipped the assignments above.
        Return bOpened
    End Function
#End Region

End Class
