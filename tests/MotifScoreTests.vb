Imports FarPoint.Win.Spread
Imports MotifScore
Imports MotifScore.Globals

''' <summary>The Motif Score window's jobs, through its own handlers.</summary>
Public Class MotifScoreTests

    Public Sub New()
        Db.Fresh()
        Db.LogIn("ann", "pw")
    End Sub

    ''' <summary>
    ''' Each row string is "flag,description,protein name,data", split on commas into f(0) to f(3).
    ''' The ids run up from FirstID. Values are pasted straight into the SQL text, so no field may
    ''' hold a comma or a single quote.
    ''' </summary>
    Private Shared Sub AddDataSet(ByVal HeaderID As Integer, ByVal Description As String, ByVal FirstID As Integer, ByVal ParamArray Rows() As String)
        Db.Exec("INSERT INTO motif_data_header VALUES (" & HeaderID & ", '" & Description & "')")
        For i As Integer = 0 To Rows.Length - 1
            Dim f() As String = Rows(i).Split(","c)
            Db.Exec("INSERT INTO motif_data (header_id, id, sequence, flagged, description, protein_name, data) VALUES (" & _
                    HeaderID & ", " & (FirstID + i) & ", 1, '" & f(0) & "', '" & f(1) & "', '" & f(2) & "', '" & f(3) & "')")
        Next
    End Sub

    ''' <summary>
    ''' Shown modelessly so that its handlers and sheets can be reached while it stays open.
    ''' </summary>
    Private Shared Function OpenWindow() As frmMotifScore
        Dim Window As New frmMotifScore
        Window.Show()
        Return Window
    End Function

    Private Shared Function Grid(ByVal Window As frmMotifScore) As FpSpread
        Return CType(Member(Window, "dgData"), FpSpread)
    End Function

    Private Shared Function Sheet(ByVal Window As frmMotifScore, ByVal Index As Integer) As DataTable
        Return CType(Grid(Window).Sheets(Index).DataSource, DataTable)
    End Function

    ''' <summary>
    ''' Picks the data set by value, then the filters, then clicks Refresh. The defaults (empty
    ''' texts, box unticked) apply no filter, as the three data rows at the first refresh below
    ''' show.
    ''' </summary>
    Private Shared Sub Refresh(ByVal Window As frmMotifScore, ByVal DataSet As Integer, Optional ByVal Description As String = "", Optional ByVal Data As String = "", Optional ByVal Flagged As Boolean = False)
        Dim Combo As MotifScore.ComboBox = CType(Member(Window, "cboDataSet"), MotifScore.ComboBox)
        Combo.FindByValue(CStr(DataSet))
        CType(Member(Window, "txtDescription"), TextBox).Text = Description
        CType(Member(Window, "txtData"), TextBox).Text = Data
        CType(Member(Window, "chkFlagged"), CheckBox).Checked = Flagged
        Click(Window, "cmdRefresh_Click")
    End Sub

    <Fact>
    Public Sub DataSetList_ShowsEveryDataSetByDescriptionAndID()
        AddDataSet(1, "First", 1, "N,P1,A,ACDE")
        AddDataSet(2, "Second", 2, "N,P2,B,ACDE")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Dim Combo As MotifScore.ComboBox = CType(Member(Window, "cboDataSet"), MotifScore.ComboBox)
                   ' Each entry reads "Description [ID]". They are sorted before comparing, so the
                   ' order of loading does not matter.
                   Assert.Equal({"First [1]", "Second [2]"}, Combo.Items.Cast(Of Object).Select(Function(i) i.ToString()).OrderBy(Function(s) s).ToArray())
                   For Each Item As Utils.ComboItem In Combo.Items
                       ' FindByValue and FindByText both return the index of the same item.
                       Assert.Same(Item, Combo.Items(Combo.FindByValue(Item.DataValue)))
                       Assert.Same(Item, Combo.Items(Combo.FindByText(Item.DataItem)))
                   Next
                   ' A value that no item has returns -1, and the first data set is selected on
                   ' opening.
                   Assert.Equal(-1, Combo.FindByValue("9", True))
                   Assert.Equal(0, Combo.SelectedIndex)
                   Window.Dispose()
               End Sub)
        ' ComboItems keeps the order of Add, with the second argument as DataValue.
        Dim Items As New Utils.ComboItems
        Items.Add("First", "1")
        Items.Add("Second", "2")
        Assert.Equal({"1", "2"}, Items.Cast(Of Utils.ComboItem).Select(Function(i) i.DataValue).ToArray())
    End Sub

    <Fact>
    Public Sub Refresh_FillsTheSheetsAndItsFiltersNarrowTheRows()
        AddDataSet(1, "Set", 1, "Y,alpha,A,ACDE", "N,beta,B,CCCC", "Y,alphabet,C,GGGG")
        ' Two motif rows ranked 1 and 2: sheet 1 (Top 1) shows one of them and sheet 2 (Top 10)
        ' shows both.
        Db.Exec("INSERT INTO motif (m_header_id, user_id, header_id, m1_start_pos, motif_1, m1_score, total_score, rank) VALUES " & _
                "(1, " & ApplicationGlobals.UserID & ", 1, 0, 'AC', 2, 2, 1), (1, " & ApplicationGlobals.UserID & ", 1, 1, 'CD', 1, 1, 2)")
        Db.Exec("INSERT INTO motif_1_score (m_header_id, user_id, code, position_1) VALUES (1, " & ApplicationGlobals.UserID & ", 'A', 1.5)")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Refresh(Window, 1)
                   Assert.Equal(3, Sheet(Window, 0).Rows.Count)
                   Assert.Equal(1, Sheet(Window, 1).Rows.Count)
                   Assert.Equal(2, Sheet(Window, 2).Rows.Count)
                   Assert.Equal(1.5, CDbl(Sheet(Window, 3).Rows(0)("POSITION_1")))
                   ' Sheet indexes used in this class: 0 data, 1 and 2 the top motifs, 3 to 6 the
                   ' four score sheets, and 7 to 9 the three gap sheets.
                   Assert.Equal(New String() {"Data", "Motif - Top 1", "Motif - Top 10", "Motif 1 - Score", "Motif 2 - Score", "Motif 3 - Score", "Motif 4 - Score", "Gap Score Motif 1-2", "Gap Score Motif 2-3", "Gap Score Motif 3-4"}, _
                                Enumerable.Range(0, 10).Select(Function(i) Grid(Window).Sheets(i).SheetName).ToArray())
                   ' "alpha" keeps both alpha and alphabet.
                   Refresh(Window, 1, "alpha")
                   Assert.Equal(2, Sheet(Window, 0).Rows.Count)
                   Refresh(Window, 1, "", "CCC")
                   Assert.Equal("beta", Sheet(Window, 0).Rows(0)("DESCRIPTION"))
                   ' Only the two Y rows remain, and FLAGGED reads back as a Boolean.
                   Refresh(Window, 1, "", "", True)
                   Assert.True(Sheet(Window, 0).Rows.Cast(Of DataRow).All(Function(r) CBool(r("FLAGGED"))))
                   Assert.Equal(2, Sheet(Window, 0).Rows.Count)
                   Window.Dispose()
               End Sub)
    End Sub

    ''' <summary>
    ''' Returns the reply for the New dialog: fill the file name and description, then press OK.
    ''' </summary>
    Private Shared Function NewSet(ByVal Window As frmMotifScore, ByVal FileName As String, ByVal Description As String) As Action(Of Form)
        Return Sub(f As Form)
                   CType(Member(f, "txtFileName"), TextBox).Text = FileName
                   CType(Member(f, "txtDescription"), TextBox).Text = Description
                   Click(f, "cmdOK_Click")
               End Sub
    End Function

    <Fact>
    Public Sub NewSet_StoresEachFastaRecordWithLongOnesInOverlappingPieces()
        ' 15000 letters cycling through the same 20 letters.
        Dim Long1 As String = String.Concat(Enumerable.Range(0, 15000).Select(Function(i) "ACDEFGHIKLMNPQRSTVWY"(i Mod 20)))
        Dim Fasta As String = Path.GetTempFileName()
        ' P1 is split over two lines and ends with '*'. P2's 15000 letters come in 250 lines of
        ' 60. P3 has no Gene_Symbol.
        File.WriteAllText(Fasta, ">P1 Gene_Symbol=ABC" & vbLf & "MKV" & vbLf & "LLA*" & vbLf & _
                                 ">P2 Gene_Symbol=DEF" & vbLf & String.Join(vbLf, Enumerable.Range(0, 250).Select(Function(i) Long1.Substring(i * 60, 60))) & "*" & vbLf & _
                                 ">P3" & vbLf & "GG" & vbLf)
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Ui.Expect(NewSet(Window, Fasta, "My set"))
                   Click(Window, "cmdNew_Click")
                   Window.Dispose()
               End Sub)
        Assert.Equal("My set", Db.Scalar("SELECT description FROM motif_data_header WHERE header_id = 1"))
        Dim Rows As DataTable = Db.Table("SELECT id, sequence, description, protein_name, data FROM motif_data ORDER BY id, sequence")
        ' The lines of a record are joined and the trailing '*' dropped, and the Gene_Symbol value
        ' becomes protein_name, empty for P3.
        Assert.Equal({"P1|ABC|MKVLLA", "P3||GG"}, Rows.Rows.Cast(Of DataRow).Where(Function(r) r("DESCRIPTION") <> "P2").Select(Function(r) r("DESCRIPTION") & "|" & r("PROTEIN_NAME") & "|" & r("DATA")).ToArray())
        Dim Pieces = Rows.Rows.Cast(Of DataRow).Where(Function(r) r("DESCRIPTION") = "P2").Select(Function(r) CStr(r("DATA"))).ToArray()
        Assert.Equal("DEF", Rows.Select("DESCRIPTION = 'P2'")(0)("PROTEIN_NAME"))
        Assert.Equal(1, Rows.Select("DESCRIPTION = 'P2'")(0)("SEQUENCE"))
        ' P2 is stored as three pieces of one record, overlapping by 20: letters 0 to 6999, 6980
        ' to 13999 (7020 long) and 13980 to the end (1020 long). Each later piece starts 20
        ' letters before the previous one ended and ends at the next multiple of 7000.
        Assert.Equal({Long1.Substring(0, 7000), Long1.Substring(6980, 7020), Long1.Substring(13980)}, Pieces)
        ' Three distinct ids among five rows, so the P2 pieces share one id and are told apart by
        ' sequence.
        Assert.Equal(3, Rows.Rows.Cast(Of DataRow).Select(Function(r) r("ID")).Distinct().Count())
    End Sub

    <Fact>
    Public Sub NewSet_CancelAndRefusedInputChangeNothing()
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Ui.Expect(Reply(DialogResult.Cancel))
                   Click(Window, "cmdNew_Click")
                   ' First a file that does not exist is refused, then an existing file with an
                   ' empty description. Neither closes the dialog with Yes, and Cancel ends it.
                   Ui.Expect(Sub(f As Form)
                                 CType(Member(f, "txtFileName"), TextBox).Text = "/no/such/file.fasta"
                                 CType(Member(f, "txtDescription"), TextBox).Text = "x"
                                 Click(f, "cmdOK_Click")
                                 Assert.NotEqual(DialogResult.Yes, f.DialogResult)
                                 CType(Member(f, "txtFileName"), TextBox).Text = Path.GetTempFileName()
                                 CType(Member(f, "txtDescription"), TextBox).Text = ""
                                 Click(f, "cmdOK_Click")
                                 Assert.NotEqual(DialogResult.Yes, f.DialogResult)
                                 Click(f, "cmdCancel_Click")
                             End Sub, Reply(DialogResult.OK), Reply(DialogResult.OK))
                   Click(Window, "cmdNew_Click")
                   Assert.Contains("does not exist", Seen(2))
                   Assert.Contains("description", Seen(3))
                   Window.Dispose()
               End Sub)
        ' No data set header was written by either cancelled attempt.
        Assert.Equal(0L, CLng(Db.Scalar("SELECT count(*) FROM motif_data_header")))
    End Sub

    ''' <summary>
    ''' Each call writes its lines to a new temp file with a GUID name, so uploads never reuse an
    ''' earlier file.
    ''' </summary>
    Private Shared Function ScoreFile(ByVal ParamArray Lines() As String) As String
        Dim Name As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllLines(Name, Lines)
        Return Name
    End Function

    <Fact>
    Public Sub Upload_EachItemShowsOnItsOwnSheetAndReadsItsFile()
        AddDataSet(1, "Set", 1, "N,P1,A,ACDE")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Refresh(Window, 1)
                   Dim Items() As String = {"mnuUploadMotif1Score", "mnuUploadPost1Score", "mnuUploadMotif2Score", "mnuUploadMotif3Score", "mnuUploadGap1Score", "mnuUploadGap2Score", "mnuUploadGap3Score"}
                   ' Sheets 0 to 2 show no upload item. Sheet i from 3 to 9 shows only Items(i -
                   ' 3), so the list order follows the sheet order.
                   For SheetIndex As Integer = 0 To 9
                       Grid(Window).ActiveSheetIndex = SheetIndex
                       Click(Window, "ctmFiles_Popup")
                       Dim Shown = Items.Where(Function(i) CType(Member(Window, i), MenuItem).Visible).ToArray()
                       Assert.Equal(If(SheetIndex < 3, New String() {}, {Items(SheetIndex - 3)}), Shown)
                   Next
                   For k As Integer = 0 To 3
                       ' Fields after the code fill POSITION_1, POSITION_2 and so on, so C's
                       ' fourth field lands in POSITION_3 = 4. Each upload replaces what its sheet
                       ' showed.
                       Ui.Expect(ChooseFile(ScoreFile("A" & vbTab & (k + 1) & vbTab & "2.5", "C" & vbTab & "0" & vbTab & "0" & vbTab & "4")))
                       Click(Window, Items(k) & "_Click")
                       Dim Scores As DataTable = Sheet(Window, 3 + k)
                       Assert.Equal({"A", "C"}, Scores.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CODE"))).ToArray())
                       Assert.Equal(CDbl(k + 1), Scores.Rows(0)("POSITION_1"))
                       Assert.Equal(4.0, Scores.Rows(1)("POSITION_3"))
                   Next
                   For k As Integer = 4 To 6
                       ' Gap files hold "gap<Tab>score" lines, read into GAP and SCORE.
                       Ui.Expect(ChooseFile(ScoreFile("0" & vbTab & "1", "3" & vbTab & "0.5")))
                       Click(Window, Items(k) & "_Click")
                       Assert.Equal({"0=1", "3=0.5"}, Sheet(Window, 3 + k).Rows.Cast(Of DataRow).Select(Function(r) r("GAP") & "=" & r("SCORE")).ToArray())
                   Next
                   ' Uploading counts as a change to save.
                   Assert.True(CBool(Member(Window, "DataChanged")))
                   Window.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub Upload_ALineWithTooManyFieldsShowsAnErrorAndKeepsTheSheet()
        AddDataSet(1, "Set", 1, "N,P1,A,ACDE")
        Db.Exec("INSERT INTO motif_1_score (m_header_id, user_id, code, position_1) VALUES (1, " & ApplicationGlobals.UserID & ", 'W', 9)")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Refresh(Window, 1)
                   ' The second line carries a code and 31 more fields. The upload shows an error,
                   ' and the sheet keeps only the W row it had before.
                   Ui.Expect(ChooseFile(ScoreFile("A" & vbTab & "1", "C" & String.Concat(Enumerable.Repeat(vbTab & "1", 31)))), Reply(DialogResult.OK))
                   Click(Window, "mnuUploadMotif1Score_Click")
                   Assert.Equal(2, Seen.Count)
                   Assert.Equal("W", Sheet(Window, 3).Rows(0)("CODE"))
                   Assert.Equal(1, Sheet(Window, 3).Rows.Count)
                   Window.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub Flags_ARowsBoxCheckAllAndUncheckAllChangeTheDataSheet()
        AddDataSet(1, "Set", 1, "N,P1,A,ACDE", "Y,P2,B,ACDE")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Refresh(Window, 1)
                   Dim Flags = Function() String.Join(",", Sheet(Window, 0).Rows.Cast(Of DataRow).Select(Function(r) CBool(r("FLAGGED")).ToString()))
                   Assert.Equal("False,True", Flags())
                   Assert.False(CBool(Member(Window, "DataChanged")))
                   Ui.Pump()
                   ' The first DataGridView in the window shows the data sheet. Column 1 of row 0
                   ' is the flag of P1.
                   Dim View As DataGridView = Window.Controls.Cast(Of Control).SelectMany(Function(c) Ui.Controls(c)).OfType(Of DataGridView)().First()
                   View.CurrentCell = View.Rows(0).Cells(1)
                   Dim Space As New KeyEventArgs(Keys.Space)
                   ' A Space key pressed on the flag cell ticks it, and this marks the window as
                   ' changed.
                   Member(View, "OnKeyDown", Space)
                   Member(View, "OnKeyUp", Space)
                   Assert.Equal("True,True", Flags())
                   Assert.True(CBool(Member(Window, "DataChanged")))
                   Click(Window, "cmdUncheckAll_Click")
                   Assert.Equal("False,False", Flags())
                   Click(Window, "cmdCheckAll_Click")
                   Assert.Equal("True,True", Flags())
                   Window.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub Save_WritesFlagsAndScoresInOneTransaction_AndAnEmptyScoreWritesNothing()
        AddDataSet(1, "Set", 1, "N,P1,A,ACDE", "N,P2,B,ACDE")
        Dim User As Integer = ApplicationGlobals.UserID
        ' The gap 2-3 row on sheet 8 is not touched here and must survive the save.
        Db.Exec("INSERT INTO gapscoring_2 (m_header_id, user_id, gap, score) VALUES (1, " & User & ", 7, 7)")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Refresh(Window, 1)
                   Click(Window, "cmdCheckAll_Click")
                   Sheet(Window, 3).Rows.Add("A", 1.5)
                   Sheet(Window, 7).Rows.Add(2, 0.25)
                   ' A gap row scoring 0 is not saved: only 2=0.25 comes back after the refresh.
                   Sheet(Window, 7).Rows.Add(3, 0)
                   ' A culture that writes 1,5 saves the same numbers.
                   Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                   ' Saved under a culture that writes 1,5, the scores still come back as 1.5, so
                   ' the conversion does not depend on the culture.
                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                   Try
                       Assert.Equal(DialogResult.Yes, Member(Window, "Save"))
                   Finally
                       Threading.Thread.CurrentThread.CurrentCulture = Culture
                   End Try
                   Refresh(Window, 1)
                   Assert.Equal(1.5, CDbl(Sheet(Window, 3).Rows(0)("POSITION_1")))
                   Assert.Equal({"2=0.25"}, Sheet(Window, 7).Rows.Cast(Of DataRow).Select(Function(r) r("GAP") & "=" & r("SCORE")).ToArray())
                   Assert.Equal({"7=7"}, Sheet(Window, 8).Rows.Cast(Of DataRow).Select(Function(r) r("GAP") & "=" & r("SCORE")).ToArray())

                   Click(Window, "cmdUncheckAll_Click")
                   ' A post row with an empty position makes Save return No with a message.
                   ' Nothing of it is written: the flags stay checked (2 flagged rows) and
                   ' post_1_score stays empty, and the window still counts as changed.
                   Dim Row As DataRow = Sheet(Window, 4).Rows.Add("C")
                   Row("POSITION_5") = DBNull.Value
                   Ui.Expect(Reply(DialogResult.OK))
                   Assert.Equal(DialogResult.No, Member(Window, "Save"))
                   Assert.True(CBool(Member(Window, "DataChanged")))
                   Window.Dispose()
               End Sub)
        Assert.Equal(2L, CLng(Db.Scalar("SELECT count(*) FROM motif_data WHERE flagged = 'Y'")))
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM motif_1_score")))
        Assert.Equal(0L, CLng(Db.Scalar("SELECT count(*) FROM post_1_score")))
    End Sub

    <Fact>
    Public Sub Save_BeforeAnyRefreshOrAfterAFailedOne_WritesToTheSetTheScoresBelongTo()
        AddDataSet(1, "First", 1, "N,P1,A,ACDE")
        AddDataSet(2, "Second", 2, "N,P2,B,ACDE")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   ' No Refresh has run yet; the save writes to the set chosen in the list, here
                   ' set 1.
                   CType(Member(Window, "cboDataSet"), MotifScore.ComboBox).FindByValue("1")
                   Sheet(Window, 3).Rows.Add("A", 1.5)
                   Assert.Equal(DialogResult.Yes, Member(Window, "Save"))
                   Refresh(Window, 1)
                   Assert.Equal(1, Sheet(Window, 3).Rows.Count)
                   ' The server refuses the next Refresh, so the grid still shows the first set.
                   File.WriteAllText(ApplicationGlobals.KeyFile, Db.ConnectionString().Replace(Db.Password, "wrong"))
                   Ui.Expect(Reply(DialogResult.OK))
                   Refresh(Window, 2)
                   File.WriteAllText(ApplicationGlobals.KeyFile, Db.ConnectionString())
                   Assert.Equal(DialogResult.Yes, Member(Window, "Save"))
                   Window.Dispose()
               End Sub)
        Assert.Equal({"1:A"}, Db.Table("SELECT m_header_id, code FROM motif_1_score").Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1)).ToArray())
    End Sub

    ''' <summary>
    ''' Shows a sheet; returns where the middle of a cell of the sheet is on the screen, or for a Row
    ''' past the grid's last, that of the line so far below it.
    ''' </summary>
    Private Shared Function ShowSheet(ByVal Window As frmMotifScore, ByVal SheetIndex As Integer, ByVal Row As Integer, Optional ByVal Column As Integer = 0) As Drawing.Point
        ' The sheet is activated and messages are pumped so its grid is laid out before cell
        ' rectangles are read.
        Grid(Window).ActiveSheetIndex = SheetIndex
        Ui.Pump()
        Dim Rows As Integer = View(Window, SheetIndex).Rows.Count
        ' For a Row past the last one, the last row's rectangle is moved down by (Row - Rows + 1)
        ' row heights. With one row and Row = 1, this gives the line just below row 0.
        Dim Cell As Drawing.Rectangle = View(Window, SheetIndex).GetCellDisplayRectangle(Column, Math.Min(Row, Rows - 1), False)
        Cell.Offset(0, Cell.Height * Math.Max(0, Row - Rows + 1))
        Return View(Window, SheetIndex).PointToScreen(New Drawing.Point(Cell.X + Cell.Width \ 2, Cell.Y + Cell.Height \ 2))
    End Function

    ''' <summary>The grid that shows a sheet.</summary>
    Private Shared Function View(ByVal Window As frmMotifScore, ByVal SheetIndex As Integer) As DataGridView
        Return CType(Member(Grid(Window).Sheets(SheetIndex), "Grid"), DataGridView)
    End Function

    <Fact>
    Public Sub Paste_CtrlVOverwritesAFilledSheetFromTheClickedRow_AndFillsAnEmptySheetWithThePastedRowsOnly()
        AddDataSet(1, "Set", 1, "N,P1,A,ACDE")
        Dim User As Integer = ApplicationGlobals.UserID
        Db.Exec("INSERT INTO gapscoring_1 (m_header_id, user_id, gap, score) VALUES (1, " & User & ", 0, 1), (1, " & User & ", 1, 0.5)")
        ' Two tab-separated rows: gap 0 scoring 2.5 and gap 3 scoring 1.
        Dim Pasted As String = "0" & vbTab & "2.5" & vbCrLf & "3" & vbTab & "1" & vbCrLf
        Dim Window As frmMotifScore = Nothing
        Dim Gaps = Function(SheetIndex As Integer) Sheet(Window, SheetIndex).Rows.Cast(Of DataRow)().Select(Function(r) r("GAP") & ":" & r("SCORE")).ToArray()
        Dim Cell As Drawing.Point
        Ui.Run(Sub()
                   Window = OpenWindow()
                   Refresh(Window, 1)
                   Clipboard.SetText(Pasted)
                   Cell = ShowSheet(Window, 7, 0)
               End Sub)
        Ui.Press("mousemove " & Cell.X & " " & Cell.Y & " click 1 sleep 0.3 key ctrl+v")
        Ui.Run(Sub()
                   ' Sheet 7 held gaps 0 and 1. Pasting at row 0 overwrites both, and the cell is
                   ' not left in edit mode.
                   Assert.Equal({"0:2.5", "3:1"}, Gaps(7))
                   Assert.False(View(Window, 7).IsCurrentCellInEditMode)
                   Assert.True(CBool(Member(Window, "DataChanged")))
                   Cell = ShowSheet(Window, 9, 0)
               End Sub)
        Ui.Press("mousemove " & Cell.X & " " & Cell.Y & " click 1 sleep 0.3 key ctrl+v")
        Ui.Run(Sub()
                   ' The empty sheet 9 gets exactly the two pasted rows, with no extra blank row.
                   Assert.Equal({"0:2.5", "3:1"}, Gaps(9))
                   Assert.False(View(Window, 9).IsCurrentCellInEditMode)
                   Assert.Equal(DialogResult.Yes, Member(Window, "Save"))
                   Window.Dispose()
               End Sub)
        ' Sheet 7 saves to gapscoring_1 and sheet 9 to gapscoring_3.
        Assert.Equal("0:2.5,3:1", String.Join(",", Db.Table("SELECT gap || ':' || score FROM gapscoring_1 ORDER BY gap").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        Assert.Equal("0:2.5,3:1", String.Join(",", Db.Table("SELECT gap || ':' || score FROM gapscoring_3 ORDER BY gap").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
    End Sub

    <Fact>
    Public Sub NewRow_TypedIntoAnEmptyScoreSheetIsSavedAlone_AndTheDataSheetOffersNone()
        AddDataSet(1, "Set", 1, "N,P1,A,ACDE")
        Dim Window As frmMotifScore = Nothing
        Dim Cell As Drawing.Point
        Ui.Run(Sub()
                   Window = OpenWindow()
                   Refresh(Window, 1)
                   Cell = ShowSheet(Window, 3, 0)
               End Sub)
        ' Typing A, Tab, 1 and Return into the empty motif-1 sheet makes one row, and the untyped
        ' POSITION_2 reads back as 0.
        Ui.Press("mousemove " & Cell.X & " " & Cell.Y & " click 1 sleep 0.3 type A")
        Ui.Press("key Tab type 1")
        Ui.Press("key Return")
        Ui.Run(Sub()
                   Assert.Equal({"A:1:0"}, Sheet(Window, 3).Rows.Cast(Of DataRow)().Select(Function(r) r("CODE") & ":" & r("POSITION_1") & ":" & r("POSITION_2")).ToArray())
                   ' A click on the line below the data sheet's only row adds no row, so the data
                   ' sheet offers no new row.
                   Cell = ShowSheet(Window, 0, 1, 1)
               End Sub)
        Ui.Press("mousemove " & Cell.X & " " & Cell.Y & " click 1")
        Ui.Run(Sub()
                   Assert.Equal(1, Sheet(Window, 0).Rows.Count)
                   ' The window is widened to the screen's width so the Save button lies on screen
                   ' for the real click.
                   Window.SetBounds(0, 0, Screen.PrimaryScreen.Bounds.Width, Window.Height)
                   Ui.Pump()
                   Dim Save As Control = CType(Member(Window, "cmdSave"), Control)
                   Cell = Save.PointToScreen(New Drawing.Point(Save.Width \ 2, Save.Height \ 2))
               End Sub)
        Ui.Press("mousemove " & Cell.X & " " & Cell.Y & " click 1")
        Ui.Run(Sub() Window.Dispose())
        Assert.Equal("A:1:0", String.Join(",", Db.Table("SELECT code || ':' || position_1 || ':' || position_2 FROM motif_1_score").Rows.Cast(Of DataRow)().Select(Function(r) r(0))))
        ' The save leaves motif_data at its single row.
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM motif_data")))
    End Sub

    <Fact>
    Public Sub ExportToExcel_WritesAnXlsWithTheSheetsHeadersAndValues()
        AddDataSet(1, "Set", 1, "Y,P1,A,ACDE")
        Db.Exec("INSERT INTO gapscoring_1 (m_header_id, user_id, gap, score) VALUES (1, " & ApplicationGlobals.UserID & ", 3, 0.5)")
        Dim Target As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Ui.Run(Sub()
                   ApplicationGlobals.DebugMode = 1
                   Dim Window As frmMotifScore = OpenWindow()
                   Refresh(Window, 1)
                   ApplicationGlobals.DebugMode = 0
                   ' The export reads the main window through the private m_Main, so a new frmMain
                   ' is set there for the export and cleared after it.
                   Dim Field = GetType(ApplicationGlobals).GetField("m_Main", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                   Field.SetValue(Nothing, New frmMain)
                   Ui.Expect(ChooseFile(Target))
                   Click(Window, "mnuExportToExcel_Click")
                   Field.SetValue(Nothing, Nothing)
                   Window.Dispose()
               End Sub)
        Using Input As New FileStream(Target, FileMode.Open)
            Dim Book As New NPOI.HSSF.UserModel.HSSFWorkbook(Input)
            ' One workbook sheet per grid sheet, ten in all, named as in the grid.
            Assert.Equal(10, Book.NumberOfSheets)
            Dim Data = Book.GetSheet("Data")
            ' The header row carries the column captions, with " " over the flag column. The flag
            ' is written as a Boolean and the ID as a number.
            Assert.Equal({"ID", " ", "Description", "Protein Name", "Data"}, Enumerable.Range(0, 5).Select(Function(i) Data.GetRow(0).GetCell(i).StringCellValue).ToArray())
            Assert.Equal(1.0, Data.GetRow(1).GetCell(0).NumericCellValue)
            Assert.True(Data.GetRow(1).GetCell(1).BooleanCellValue)
            Assert.Equal("ACDE", Data.GetRow(1).GetCell(4).StringCellValue)
            Dim Gaps = Book.GetSheet("Gap Score Motif 1-2")
            Assert.Equal("Gap", Gaps.GetRow(0).GetCell(0).StringCellValue)
            Assert.Equal(0.5, Gaps.GetRow(1).GetCell(1).NumericCellValue)
        End Using
    End Sub

    <Fact>
    Public Sub Close_WithUnsavedChangesAsks_CancelKeepsNoClosesYesSaves()
        AddDataSet(1, "Set", 1, "N,P1,A,ACDE")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   Refresh(Window, 1)
                   Click(Window, "cmdCheckAll_Click")
                   ' Cancel keeps the window open after the "Save Changes" question, and Yes saves
                   ' the ticks and closes it.
                   Ui.Expect(Reply(DialogResult.Cancel))
                   Window.Close()
                   Assert.Contains("Save Changes", LastSeen)
                   Assert.False(Window.IsDisposed)
                   Ui.Expect(Reply(DialogResult.Yes))
                   Window.Close()
                   Assert.True(Window.IsDisposed)
                   Window = OpenWindow()
                   Refresh(Window, 1)
                   Click(Window, "cmdUncheckAll_Click")
                   ' A new window's unticks, answered No, close without saving, so the flag stays
                   ' Y.
                   Ui.Expect(Reply(DialogResult.No))
                   Window.Close()
                   Assert.True(Window.IsDisposed)
               End Sub)
        Assert.Equal("Y", Db.Scalar("SELECT flagged FROM motif_data"))
    End Sub

    <Fact>
    Public Sub Refresh_Over65000MotifRowsOffersTheExport_AndLoadsInOnePassAfterNoOrAFolderError()
        AddDataSet(1, "Big", 1, "N,P1,A,ACDE", "N,P2,B,ACDE")
        ' Exactly 65000 motif rows for set 1, alternating between pieces 1 and 2, with ranks 1 to
        ' 10.
        Db.Exec("INSERT INTO motif (m_header_id, user_id, header_id, rank) SELECT 1, " & ApplicationGlobals.UserID & ", 1 + g % 2, 1 + g % 10 FROM generate_series(0, 64999) g")
        Ui.Run(Sub()
                   Dim Window As frmMotifScore = OpenWindow()
                   ' The export is offered already at 65000 rows. Answering No still loads all
                   ' 65000 rows into sheet 2.
                   Ui.Expect(Reply(DialogResult.No))
                   Refresh(Window, 1)
                   Assert.Contains("65000 record(s)", LastSeen)
                   Assert.Equal(65000, Sheet(Window, 2).Rows.Count)
                   ' Answering Yes ends in a message naming shell32, answered OK, and the rows are
                   ' still loaded in one pass.
                   Ui.Expect(Reply(DialogResult.Yes), Reply(DialogResult.OK))
                   Refresh(Window, 1)
                   Assert.Contains("shell32", LastSeen)
                   Assert.Equal(65000, Sheet(Window, 2).Rows.Count)
                   Window.Dispose()
               End Sub)
    End Sub

    <Fact>
    Public Sub ErrorDialog_ShowAndHideDetails_AndTheChoiceIsKept()
        Ui.Run(Sub()
                   CloseTraceLog()
                   Dim Main As New frmMain
                   Ui.Expect(LogInAs("ann", "pw"))
                   Main.Show()
                   Dim Field = GetType(ApplicationGlobals).GetField("m_Main", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                   Field.SetValue(Nothing, Main)
                   Try
                       ' With ErrorOnly, the first error dialog opens with details hidden. Show
                       ' Details reveals them, with Message "broken". The second dialog opens with
                       ' details already shown, and hiding them there leaves ShowErrorDetails at
                       ' ErrorOnly.
                       ApplicationGlobals.ShowErrorDetails = Enums.ErrorMode.ErrorOnly
                       Ui.Expect(Sub(f As Form)
                                     Dim Details As ListView = CType(Member(f, "lvProperties"), ListView)
                                     Assert.False(Details.Visible)
                                     Click(f, "cmdShowDetails_Click")
                                     Assert.True(Details.Visible)
                                     Assert.Contains(Details.Items.Cast(Of ListViewItem), Function(i) i.Text = "Message" AndAlso i.SubItems(1).Text = "broken")
                                     Click(f, "cmdOK_Click")
                                 End Sub, Sub(f As Form)
                                              Assert.True(CType(Member(f, "lvProperties"), ListView).Visible)
                                              Click(f, "cmdShowDetails_Click")
                                              Assert.False(CType(Member(f, "lvProperties"), ListView).Visible)
                                              Click(f, "cmdOK_Click")
                                          End Sub)
                       ' ShowError is reached by reflection on MotifScore.Utils.CommonRoutines and
                       ' called with the exception and three further arguments.
                       Dim ShowError = GetType(frmMain).Assembly.GetType("MotifScore.Utils.CommonRoutines").GetMethod("ShowError")
                       ShowError.Invoke(Nothing, {New InvalidOperationException("broken"), Nothing, Nothing, ""})
                       ShowError.Invoke(Nothing, {New InvalidOperationException("broken"), Nothing, Nothing, ""})
                       Assert.Equal(Enums.ErrorMode.ErrorOnly, ApplicationGlobals.ShowErrorDetails)
                   Finally
                       Field.SetValue(Nothing, Nothing)
                       Main.Dispose()
                   End Try
               End Sub)
    End Sub

End Class
