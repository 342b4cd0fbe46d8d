Imports MotifScore
Imports MotifScore.Globals

''' <summary>Find Motif(s): the database procedures through MData's calls, and frmProcess.</summary>
Public Class FindMotifTests

    ''' <summary>
    ''' The user id returned by the login in the constructor. Every score row and every call in this
    ''' class is keyed by it.
    ''' </summary>
    Private ReadOnly m_User As Integer

    Public Sub New()
        Db.Fresh()
        m_User = Db.LogIn("ann", "pw")
        Db.Exec("INSERT INTO motif_data_header VALUES (1, 'Example')")
        ' One flagged piece, CAAGCA, six letters long.
        Db.Exec("INSERT INTO motif_data (header_id, id, sequence, flagged, description, data) VALUES (1, 1, 1, 'Y', 'P1', 'CAAGCA')")
        ' Motif 1 has two positions: A scores 1 at position 1 and 2 at position 2, and C scores 3
        ' and 0. Letters with no row, such as G, score nothing.
        Db.Exec("INSERT INTO motif_1_score (m_header_id, user_id, code, position_1, position_2) VALUES (1, " & m_User & ", 'A', 1, 2), (1, " & m_User & ", 'C', 3, 0)")
    End Sub

    Private Function Run() As String
        Dim Gateway As New MData
        ' Two workers are allocated and CreateMotif runs for threads 1 and 2 in turn, so the
        ' result covers every piece whichever thread it was dealt to.
        Gateway.ALLOCATE_MOTIF_PER_THREAD(1, False, m_User, 2)
        Gateway.CreateMotif(1, m_User, False, 1)
        Gateway.CreateMotif(1, m_User, False, 2)
        Dim Rows As DataTable = Gateway.GetMotif(1, m_User, "", "", False, 0, 0)
        Gateway.Dispose()
        ' Each row reads rank:total@motif-1 start. When a post-motif position exists, "+gap>post
        ' start and letter" is appended.
        Return String.Join(" ", Rows.Rows.Cast(Of DataRow).Select(Function(r) r("RANK") & ":" & r("TOTAL_SCORE") & "@" & r("M1_START_POS") & _
            If(r("P1_START_POS") Is DBNull.Value, "", "+" & r("GAP_1") & ">" & r("P1_START_POS") & r("POST_1"))))
    End Function

    <Fact>
    Public Sub WorkedExample_MotifOneAlone()
        ' Sliding the two-letter motif over CAAGCA gives 6 - 2 + 1 = 5 windows. They score
        ' CA=3+2=5 at 0, AA=1+2=3 at 1, AG=1+0=1 at 2, GC=0 at 3 and CA=5 at 4. The tie at 5 is
        ' ranked by the lower start first.
        Assert.Equal("1:5@0 2:5@4 3:3@1 4:1@2 5:0@3", Run())
    End Sub

    <Fact>
    Public Sub WorkedExample_WithMotifTwoAndAGapTable()
        Db.Exec("INSERT INTO post_1_score (m_header_id, user_id, code, position_1) VALUES (1, " & m_User & ", 'G', 4)")
        Db.Exec("INSERT INTO gapscoring_1 (m_header_id, user_id, gap, score) VALUES (1, " & m_User & ", 0, 1), (1, " & m_User & ", 1, 0.5)")
        ' Post 1 scores G=4 at position 1, and gaps 0 and 1 score 1 and 0.5. Rank 1 is CA at 0
        ' (5), gap 1 (0.5) and G at 0+2+1=3 (4), giving 9.5. Rank 7 is GC at 3 (0), gap 0 (1) and
        ' A at 5 (0), giving 1. Starts whose post letter would fall past the sixth letter, such as
        ' 4 with gap 0 or 3 with gap 1, give no row.
        Assert.Equal("1:9.5@0+1>3G 2:8@1+0>3G 3:6@0+0>2A 4:3.5@1+1>4C 5:2@2+0>4C 6:1.5@2+1>5A 7:1@3+0>5A", Run())
    End Sub

    <Fact>
    Public Sub Chain_StopsAtAMotifWithoutAGapTable_AndMotifOneWithoutLengthFindsNothing()
        Db.Exec("INSERT INTO post_1_score (m_header_id, user_id, code, position_1) VALUES (1, " & m_User & ", 'G', 4)")
        ' With a post-1 score but no gap table for motif 1, the output is the same as motif 1
        ' alone.
        Assert.Equal("1:5@0 2:5@4 3:3@1 4:1@2 5:0@3", Run())
        ' Once every position score of motif 1 is zero, Run returns an empty string: no motif rows
        ' at all.
        Db.Exec("UPDATE motif_1_score SET position_1 = 0, position_2 = 0")
        Assert.Equal("", Run())
    End Sub

    <Fact>
    Public Sub Allocation_DealsOnlyFlaggedPiecesWhenAsked_AndClearsEarlierResults()
        ' Piece 2 is unflagged and piece 3 is flagged, both in header 1.
        Db.Exec("INSERT INTO motif_data (header_id, id, sequence, flagged, description, data) VALUES (1, 2, 1, 'N', 'P2', 'CA'), (1, 3, 1, 'Y', 'P3', 'CA')")
        Dim Gateway As New MData
        Gateway.ALLOCATE_MOTIF_PER_THREAD(1, True, m_User, 2)
        ' With flagged-only and two threads, piece 1 goes to thread 1 and piece 3 to thread 2, and
        ' piece 2 is not dealt at all.
        Assert.Equal("1:1 3:2", String.Join(" ", Db.Table("SELECT id, thread_id FROM motif_thread ORDER BY id").Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1))))
        Gateway.CreateMotif(1, m_User, True, 1)
        ' Thread 1 holds only CAAGCA, so its five windows give five motif rows.
        Assert.Equal(5, Gateway.FindMotifCount(1))
        Gateway.ALLOCATE_MOTIF_PER_THREAD(1, False, m_User, 2)
        ' A new allocation removes the earlier motif rows for the data set, and without the flag
        ' filter it deals all three pieces.
        Assert.Equal(0, Gateway.FindMotifCount(1))
        Assert.Equal(3L, CLng(Db.Scalar("SELECT count(*) FROM motif_thread")))
        Gateway.Dispose()
    End Sub

    <Fact>
    Public Sub FindMotif_FromTheButtonRunsTheWorkersAndRefreshFillsTheResultSheets()
        Ui.Run(Sub()
                   Dim Window As New frmMotifScore
                   Window.Show()
                   CType(Member(Window, "cboDataSet"), MotifScore.ComboBox).FindByValue("1")
                   Click(Window, "cmdRefresh_Click")
                   Ui.Expect(Leave, Reply(DialogResult.Yes))
                   Click(Window, "cmdFindMotif_Click")
                   Assert.Contains("Motif's have been compiled", LastSeen)
                   Dim Spread As FarPoint.Win.Spread.FpSpread = CType(Member(Window, "dgData"), FarPoint.Win.Spread.FpSpread)
                   ' Sheet 2 holds all five scored windows of CAAGCA. Sheet 1 holds a single row
                   ' scoring 5, although two windows tie at 5.
                   Assert.Equal(5, CType(Spread.Sheets(2).DataSource, DataTable).Rows.Count)
                   Assert.Equal({5.0}, CType(Spread.Sheets(1).DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("TOTAL_SCORE"))).ToArray())
                   Window.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub Workers_EachReportTheirOwnOutcome_AndSetTheStatusTextOnTheWindowsThread()
        Dim Gateway As New MData
        ' A single thread, so worker 1 is dealt the only piece.
        Gateway.ALLOCATE_MOTIF_PER_THREAD(1, False, m_User, 1)
        Gateway.Dispose()
        ApplicationGlobals.HeaderID = 1
        ApplicationGlobals.ProcessFlagged = False
        Ui.Run(Sub()
                   Dim Bar As New StatusBar
                   Bar.Panels.Add("")
                   Bar.CreateControl()
                   ApplicationGlobals.StatusBar = Bar.Panels(0)
                   ' As under a debugger: a control touched from another thread throws.
                   Dim Checked As Boolean = Control.CheckForIllegalCrossThreadCalls
                   Control.CheckForIllegalCrossThreadCalls = True
                   Try
                       Dim RunWorker = Function() As myThread
                                           Dim Worker As New myThread(1)
                                           Dim t As New Threading.Thread(AddressOf Worker.StartMotifCalculation)
                                           t.Start()
                                           t.Join()
                                           Return Worker
                                       End Function
                       ' The first worker runs with a refused password. Join waits for it before
                       ' the correct key file is restored for the second.
                       File.WriteAllText(ApplicationGlobals.KeyFile, Db.ConnectionString().Replace(Db.Password, "wrong"))
                       Dim Refused As myThread = RunWorker()
                       File.WriteAllText(ApplicationGlobals.KeyFile, Db.ConnectionString())
                       Dim Done As myThread = RunWorker()
                       ' The status text set by the worker must reach the bar only through the
                       ' window's thread; pumping lets it arrive before it is checked.
                       Ui.Pump()
                       Assert.Equal(Constants.ProcessStatus.Failed, Refused.ProcessStatus)
                       Assert.NotEqual("", Refused.ProcessingError)
                       Assert.Equal(Constants.ProcessStatus.Success, Done.ProcessStatus)
                       Assert.Equal("", Done.ProcessingError)
                       Assert.Equal("Motif has been updated...", Bar.Panels(0).Text)
                   Finally
                       Control.CheckForIllegalCrossThreadCalls = Checked
                       Bar.Dispose()
                   End Try
               End Sub)
        ' Only the second worker wrote rows: the five windows of CAAGCA.
        Assert.Equal(5L, CLng(Db.Scalar("SELECT count(*) FROM motif")))
    End Sub

    <Fact>
    Public Sub FindMotif_WithNoRowToDoSaysSo()
        ' With every piece unflagged and ProcessFlagged on, frmProcess has nothing to do. It
        ' returns No and reports "no rows" in a message.
        Db.Exec("UPDATE motif_data SET flagged = 'N'")
        ApplicationGlobals.HeaderID = 1
        ApplicationGlobals.ProcessFlagged = True
        Ui.Run(Sub()
                   Ui.Expect(Reply(DialogResult.OK))
                   Dim Process As New frmProcess
                   Assert.Equal(DialogResult.No, Process.ShowDialog())
                   Assert.Contains("no rows", Seen(1))
               End Sub)
    End Sub

End Class
