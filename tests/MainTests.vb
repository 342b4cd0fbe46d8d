Imports MotifScore
Imports MotifScore.Globals

''' <summary>The main window: Help > About and the Window menu, and the program's start.</summary>
Public Class MainTests

    Public Sub New()
        Db.Fresh()
        Db.LogIn("ann", "pw")
    End Sub

    <Fact>
    Public Sub About_ShowsTheAssemblysDetails()
        Ui.Run(Sub()
                   Dim Main As New frmMain
                   Dim Details As New Dictionary(Of String, String)
                   ' Copies each lvDetails row into Details, keyed by its first column, and then
                   ' closes the About box. The assertions run once mnuHelpAbout_Click has
                   ' returned.
                   Ui.Expect(Sub(f As Form)
                                 For Each Item As ListViewItem In CType(Member(f, "lvDetails"), ListView).Items
                                     Details(Item.Text) = Item.SubItems(1).Text
                                 Next
                                 Click(f, "cmdOK_Click")
                             End Sub)
                   Click(Main, "mnuHelpAbout_Click")
                   Assert.Equal("Motif Score", Details("Title"))
                   Assert.Equal("1.0.0.0", Details("Version"))
                   Assert.Equal("MotifScore", Details("Product"))
                   Assert.Equal("MotifScore", Details("Company"))
                   Assert.StartsWith("Copyright", Details("Copyright"))
                   Assert.StartsWith("v4.0", Details("Runtime Version"))
                   Main.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub Start_LogsInOpensMotifScoreWithTheStatusBar_AndTheWindowMenuArrangesWindows()
        Ui.Run(Sub()
                   CloseTraceLog()
                   Dim Main As New frmMain
                   Ui.Expect(LogInAs("ann", "pw"))
                   Main.Show()
                   Ui.Pump()
                   ' The caption carries the name used at login.
                   Assert.StartsWith("Motif ( Logged in as ann)", Main.Text)
                   Assert.True(File.Exists(ApplicationGlobals.LogFile))
                   ' The progress bar and the Trace1 control are both hosted inside the status
                   ' bar.
                   Assert.Same(CType(Member(Main, "sbrMain"), StatusBar), CType(Member(Main, "ProgressBar1"), ProgressBar).Parent)
                   Assert.Same(CType(Member(Main, "sbrMain"), StatusBar), CType(Member(Main, "Trace1"), Control).Parent)
                   ' Starting opens exactly one MDI child, the Motif Score window.
                   Assert.IsType(Of frmMotifScore)(Main.MdiChildren.Single())
                   Dim Other As New Form With {.MdiParent = Main, .Text = "Other"}
                   Other.Show()
                   ' Both children are set to Normal so that their positions after each layout can
                   ' be compared.
                   For Each Child As Form In Main.MdiChildren
                       Child.WindowState = FormWindowState.Normal
                   Next
                   ' Tiling vertically puts the two children side by side (same Top, different
                   ' Left), tiling horizontally stacks them (same Left), and cascading offsets
                   ' both. Arrange Icons is only clicked, with nothing checked.
                   Click(Main, "mnuTileVertical_Click")
                   Dim a As Form = Main.MdiChildren(0), b As Form = Main.MdiChildren(1)
                   Assert.Equal(a.Top, b.Top)
                   Assert.NotEqual(a.Left, b.Left)
                   Click(Main, "mnuTileHorizontal_Click")
                   Assert.Equal(a.Left, b.Left)
                   Assert.NotEqual(a.Top, b.Top)
                   Click(Main, "mnuCascade_Click")
                   Assert.NotEqual(a.Left, b.Left)
                   Assert.NotEqual(a.Top, b.Top)
                   Click(Main, "mnuArrangeIcons_Click")
                   Other.Dispose()
                   Main.Dispose()
               End Sub)
    End Sub

    ''' <summary>Chooses File > Exit in the running program's main window.</summary>
    Private Shared Sub ChooseExit()
        ' Finds the visible window whose title starts "Motif (" then " Logged", and clicks at the
        ' window offsets 34,9 and then 48,54. The one-second pauses give the menu time to open.
        Ui.Press("search --onlyvisible --name ^Motif.[(].Logged mousemove --window %1 34 9 click 1 sleep 1 mousemove --window %1 48 54 click 1 sleep 1")
    End Sub

    ''' <summary>Clicks the visible window that shows Text (a button); returns how many there were.</summary>
    Private Shared Function ClickOn(ByVal Text As String, Optional ByVal X As Integer = 10) As Integer
        ' The search prints one line per matching window, so counting the non-empty lines gives
        ' how many windows show exactly Text.
        Dim Found As Integer = Ui.Press("search --onlyvisible --name ^" & Text & "$").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length
        ' The click lands X pixels in and 10 down within the first window found; %1 refers to that
        ' first match.
        Ui.Press("search --onlyvisible --name ^" & Text & "$ mousemove --window %1 " & X & " 10 click 1")
        Return Found
    End Function

    ''' <summary>
    ''' Starts the program as a user does, with ann remembered at the login: OK, Refresh, a tick in
    ''' the flag of the data set's second row, then File > Exit (clicks on the real windows). Body
    ''' goes on from there; the program is ended if it still runs after.
    ''' </summary>
    Private Shared Sub ExitWithAChange(ByVal Body As Action(Of Process))
        ' Data set 1 is rebuilt with P2 unflagged, so ticking its flag is the only change before
        ' Exit.
        Db.Exec("TRUNCATE motif_data_header, motif_data")
        Db.Exec("INSERT INTO motif_data_header VALUES (1, 'Set')")
        Db.Exec("INSERT INTO motif_data (header_id, id, sequence, flagged, description, protein_name, data) VALUES (1, 1, 1, 'Y', 'P1', 'A', 'ACDE'), (1, 2, 1, 'N', 'P2', 'B', 'CCCC')")
        ' Saving these settings makes the login open with ann already filled in, so a single click
        ' on OK logs in.
        Dim Remembered As New MotifScore.Settings With {.ServerName = Db.Server, .UserName = "ann", .Password = "pw"}
        Remembered.Save()
        CloseTraceLog()
        ' The program runs under mono from the test's base folder, with no shell, so the Process
        ' object can be checked and killed directly.
        Using Program As Process = Process.Start(New ProcessStartInfo("mono", "MotifScore.exe") With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
            Try
                ' --sync waits until the OK and Refresh windows exist before clicking them.
                Ui.Press("search --sync --onlyvisible --name ^OK$ sleep 1 mousemove --window %1 10 10 click 1")
                Ui.Press("search --sync --onlyvisible --name ^&Refresh$ sleep 1 mousemove --window %1 10 10 click 1")
                Ui.Press("search --onlyvisible --name ^Data$ mousemove --window %1 56 56 click 1")
                ChooseExit()
                Body(Program)
            Finally
                ' Killed in Finally so that a failing Body never leaves the program running for
                ' the next test.
                If Not Program.HasExited Then Program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Exit_WithAnUnsavedChangeAsksOnce_CancelKeepsItForALaterSave_NoEndsTheProgramWithoutSaving()
        ExitWithAChange(Sub(Program As Process)
                            ' Exit asks exactly once: after Cancel and a second's wait no Cancel
                            ' button is left, and the program still runs.
                            Assert.Equal(1, ClickOn("Cancel"))
                            Threading.Thread.Sleep(1000)
                            Assert.Equal(0, ClickOn("Cancel"))
                            Assert.False(Program.HasExited)
                            ' The Save button is clicked one pixel from its left edge. That save
                            ' writes the tick, so P2's flag is Y before the second Exit ends the
                            ' program.
                            Assert.Equal(1, ClickOn("&Save", 1))
                            Assert.Equal("Y", Db.Scalar("SELECT flagged FROM motif_data WHERE id = 2"))
                            ChooseExit()
                            Assert.True(Program.WaitForExit(5000))
                        End Sub)
        ExitWithAChange(Sub(Program As Process)
                            ' Answering No ends the program within five seconds, and P2 stays
                            ' unflagged.
                            Assert.Equal(1, ClickOn("No"))
                            Assert.True(Program.WaitForExit(5000))
                            Assert.Equal("N", Db.Scalar("SELECT flagged FROM motif_data WHERE id = 2"))
                        End Sub)
    End Sub

End Class
