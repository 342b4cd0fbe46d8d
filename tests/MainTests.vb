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
                   Assert.StartsWith("Motif ( Logged in as ann)", Main.Text)
                   Assert.True(File.Exists(ApplicationGlobals.LogFile))
                   Assert.Same(CType(Member(Main, "sbrMain"), StatusBar), CType(Member(Main, "ProgressBar1"), ProgressBar).Parent)
                   Assert.Same(CType(Member(Main, "sbrMain"), StatusBar), CType(Member(Main, "Trace1"), Control).Parent)
                   Assert.IsType(Of frmMotifScore)(Main.MdiChildren.Single())
                   Dim Other As New Form With {.MdiParent = Main, .Text = "Other"}
                   Other.Show()
                   For Each Child As Form In Main.MdiChildren
                       Child.WindowState = FormWindowState.Normal
                   Next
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

End Class
