' Lets a user pick a stored motif data set, view it and its motif results on the ten sheets of one
' FarPoint Spread grid, tick flags, import score tables from tab-delimited text files, and store
' everything back through the MData gateway in one transaction. Refresh runs LoadData, which
' copies query results into typed tables and hands them to InitGrid; InitGrid rebuilds every sheet
' and binds one table to each. Save later reads those same bound tables back from the sheets. New
' parses a sequence file into a new data set, and Find Motif(s) saves pending edits before opening
' the processing dialog. HeaderID and DataChanged are the state the handlers share, and
' DataChanged drives every save prompt.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

#Region " Class Header  Imports "

#Region " Imports "

Imports System.Text

Imports MotifScore.DataTables
Imports MotifScore.Globals.ApplicationGlobals
Imports MotifScore.Utils.CommonRoutines

Imports System.IO

#End Region

#End Region

#Region " Class  frmMotifScore "

''' <summary>
''' Public Class frmMotifScore
''' </summary>
Public Class frmMotifScore
    Inherits _WinForms

#Region " Class Member Declarations "

    ''' <summary>
    ''' Sheet positions in dgData, from Data at 0 to the third gap-score sheet at 9. InitGrid sets
    ''' the sheet count to the number of values here, so a new member adds a sheet. Every
    ''' Sheets(...) lookup, and the choice of upload menu item in ctmFiles_Popup, indexes by these
    ''' values.
    ''' </summary>
    Private Enum SHEETS
        DATA = 0
        MOTIF_TOP_ONE = 1
        MOTIF_TOP_TEN = 2
        MOTIF_1_SCORE = 3
        POST_MOTIF_1_SCORE = 4
        MOTIF_2_SCORE = 5
        MOTIF_3_SCORE = 6
        GAP_SCORE_I = 7
        GAP_SCORE_II = 8
        GAP_SCORE_III = 9
    End Enum

    ''' <summary>
    ''' Grid column positions on the Data sheet. InitGrid binds each position to the MotifData
    ''' column of the same name through DataField, and FLAGGED at 1 is the only column on that sheet
    ''' left unlocked.
    ''' </summary>
    Private Enum DATA_COLUMNS
        ID = 0
        FLAGGED = 1
        DESCRIPTION = 2
        PROTEIN_NAME = 3
        DATA = 4
    End Enum

    ''' <summary>
    ''' Column positions shared by the Top 1 and Top 10 sheets, which both show Motif rows. After
    ''' MOTIF_1 the grid labels run one ahead of the member names: POST_MOTIF_1 is shown as Motif 2,
    ''' MOTIF_2 as Motif 3 and MOTIF_3 as Motif 4.
    ''' </summary>
    Private Enum MOTIF_COLUMNS
        ID = 0
        FLAGGED = 1
        DESCRIPTION = 2
        PROTEIN_NAME = 3
        DATA = 4
        MOTIF_1_START = 5
        MOTIF_1 = 6
        SCORE_1 = 7
        POST_MOTIF_1_START = 8
        POST_MOTIF_1 = 9
        POST_SCORE_1 = 10
        GAP_1 = 11
        GAP_SCORE_1 = 12
        MOTIF_2_START = 13
        MOTIF_2 = 14
        SCORE_2 = 15
        GAP_2 = 16
        GAP_SCORE_2 = 17
        MOTIF_3_START = 18
        MOTIF_3 = 19
        SCORE_3 = 20
        GAP_3 = 21
        GAP_SCORE_3 = 22
        TOTAL_SCORE = 23
        RANK = 24
    End Enum

    ''' <summary>
    ''' Score sheets keep CODE at position 0. InitGrid binds positions 1 through MaxPosition to the
    ''' POSPrefix columns, so grid position k shows the score for sequence position k.
    ''' </summary>
    Private Enum SCORE_COLUMNS
        CODE = 0
    End Enum

    ''' <summary>
    ''' Column positions on the three gap-score sheets, in the same order as the two fields of each
    ''' uploaded line: the gap first, then its score.
    ''' </summary>
    Private Enum GAP_SCORE_COLUMNS
        GAP = 0
        SCORE = 1
    End Enum

    ''' <summary>
    ''' The upload handlers set MotifScore1, PostMotif1Score, MotifScore2 and MotifScore3 to the
    ''' table they have just bound to the matching sheet. Save reads each sheet's DataSource, not
    ''' these fields.
    ''' </summary>
    Private MotifScore1 As Motif1Score
    Private PostMotif1Score As PostMotif1Score
    Private MotifScore2 As Motif2Score
    Private MotifScore3 As Motif3Score
    ''' <summary>
    ''' Save declares locals named Motif1GapScore and Motif2GapScore, so inside Save those names
    ''' refer to its own tables, not to these fields.
    ''' </summary>
    Private Motif1GapScore As GapScore
    Private Motif2GapScore As GapScore

#End Region

    ''' <summary>
    ''' This is 0 until Refresh or a file load sets it. Save and Find Motif(s) use it as the data
    ''' set ID, and the selected set while it is 0.
    ''' </summary>
    Private HeaderID As Integer
    ''' <summary>
    ''' Holds the description entered in the New Data dialog, which LoadMotifData stores on the
    ''' header it inserts. LoadData has a parameter of the same name that hides this field inside
    ''' that method.
    ''' </summary>
    Private Description As String
    Private FlaggedOnly As Boolean
    ''' <summary>
    ''' Set when the grid is edited, pasted into or drag-filled, when a score file is uploaded, and
    ''' when Check All or Uncheck All runs. Only a successful Save or a No answer in Saved clears
    ''' it. While it is set, Find Motif(s) saves first and closing asks the user.
    ''' </summary>
    Private DataChanged As Boolean

    ''' <summary>
    ''' Fills the data-set list and builds empty sheets before the form appears. An error from
    ''' either step is shown in a plain message box, and the form still opens.
    ''' </summary>
    Private Sub frmMotifScore_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load

        ' The cursor is Hand while InitForm runs and goes back to Default afterwards, because the
        ' Try catches any exception InitForm throws.
        Me.Cursor = Cursors.Hand

        Try
            InitForm()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        StatusBar.Text = ""

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Each resize moves the buttons and stretches the grid through ResizeForm.
    ''' </summary>
    Private Sub frmMotifScore_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ResizeForm()

    End Sub

    ''' <summary>
    ''' Close raises frmMotifScore_Closing, which cancels the close when unsaved changes are not
    ''' resolved.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Passes the whole grid control to ExportToExcel with the form title and an empty file name.
    ''' The batch export in LoadData does the reverse: an empty title and a full file name.
    ''' </summary>
    Private Sub mnuExportToExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExportToExcel.Click

        Utils.CommonRoutines.ExportToExcel(Me.Text, dgData, sfdExport, "")

    End Sub

    ''' <summary>
    ''' Reloads the selected set into every sheet. The trimmed description and data text and the
    ''' Flagged box become the filter arguments that LoadData passes on to GetMotifData and
    ''' GetMotif.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdRefresh.Click

        ' With nothing selected there is no set ID to load, so the handler leaves the grid and
        ' buttons untouched.
        If cboDataSet.SelectedIndex = -1 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        ' LoadData makes the selected set the save target once the grid shows it, so after a
        ' failed load the set still shown stays the target.
        LoadData(CInt(cboDataSet.SelectedItem.DataValue), _
            txtDescription.Text.Trim, _
            txtData.Text.Trim, _
            chkFlagged.Checked)
        Me.Cursor = Cursors.Default

        ' Save and Find Motif(s) depend only on whether a set is selected. The check runs after
        ' LoadData, so the buttons stay enabled even when LoadData reported an error.
        cmdSave.Enabled = (cboDataSet.SelectedIndex <> -1)
        cmdFindMotif.Enabled = (cboDataSet.SelectedIndex <> -1)

        StatusBar.Text = ""

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        Save()

    End Sub

    ''' <summary>
    ''' Saves pending edits, settles which set to process, publishes it for frmProcess, and offers
    ''' to reload the grid once processing returns Yes.
    ''' </summary>
    Private Sub cmdFindMotif_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFindMotif.Click

        Dim frmProcess As New frmProcess
        Dim ResultID As DialogResult

        Try

            'Save
            If DataChanged Then
                ' A failed Save returns No and stops here, so processing never starts on a set
                ' whose edits were not stored.
                If Not Save() = DialogResult.Yes Then Exit Sub
            End If

            ' HeaderID is 0 before the first Refresh and after a New import that failed. In that
            ' case the selected set is processed, and HeaderID keeps that ID afterwards.
            Select Case HeaderID

                Case 0 'Dataset Not saved
                    Dim SelectedItem As Utils.MotifHeadeComboItem
                    If cboDataSet.SelectedIndex = -1 Then Exit Sub
                    SelectedItem = CType(cboDataSet.SelectedItem, Utils.MotifHeadeComboItem)

                    HeaderID = CInt(SelectedItem.DataValue)

            End Select

            'Process Motif(s)
            Globals.ApplicationGlobals.HeaderID = HeaderID
            ' The set ID and the Process Flagged box go into ApplicationGlobals just before the
            ' dialog opens. frmProcess is created and shown with no other input than this form as
            ' its owner.
            Globals.ApplicationGlobals.ProcessFlagged = Me.chkProcessFlagged.Checked

            ResultID = frmProcess.ShowDialog(Me)

            ' Only a Yes from the processing dialog leads to the refresh question. Any other
            ' result sets ResultID to No, so the refresh below is skipped.
            If ResultID = DialogResult.Yes Then

                ' Button1 is Yes and is the default, so pressing Enter reloads the grid.
                ResultID = _
                    MessageBox.Show("Motif's have been compiled. Do you wish to Refresh?", _
                    "Confirm Action", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                    MessageBoxDefaultButton.Button1)

            Else

                ' The else branch sets this form's DialogResult property as well as the local
                ' ResultID, and only ResultID decides whether a refresh follows.
                DialogResult = DialogResult.No
                ResultID = DialogResult.No

            End If

            ' ShowDialog does not dispose the form it shows, so the dialog is disposed here after
            ' its result has been read.
            If Not frmProcess.IsDisposed Then frmProcess.Dispose()

            ' PerformClick runs the normal Refresh handler with the current selection and filter
            ' boxes. LoadData then sets HeaderID to that selection once the grid is shown.
            If ResultID = DialogResult.Yes Then

                'Refresh
                Call Me.cmdRefresh.PerformClick()

            End If


        Catch ex As Exception

            Me.Cursor = Cursors.Default

            ShowError(ex, Nothing, Nothing, "")

        End Try

    End Sub

    ''' <summary>
    ''' Asks frmNewData for a file and a description, then imports the file as a new data set.
    ''' FileName stays empty, and nothing is imported, unless the dialog closed with Yes.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click

        Dim FileName As String = ""
        Dim frmNewData As frmNewData
        Dim sDescription As String = ""

        Try

            frmNewData = New frmNewData

            Call frmNewData.ShowDialog(Me)

            If Not IsNothing(frmNewData) Then

                If frmNewData.DialogResult = DialogResult.Yes Then

                    FileName = frmNewData.FileName
                    sDescription = frmNewData.Description

                End If

            End If

            If FileName <> "" Then

                ' HeaderID is cleared before the import. If LoadMotifData fails, Save and Find
                ' Motif(s) therefore fall back to the selected set rather than the set last shown.
                ' On success, LoadMotifData sets HeaderID to the new header.
                HeaderID = 0
                Description = sDescription

                Me.Cursor = Cursors.WaitCursor
                ' LoadMotifData also blanks every sheet through InitGrid, whether or not the
                ' import worked, so new data appears only after a Refresh.
                LoadMotifData(FileName)
                Me.Cursor = Cursors.Default


            End If

        Catch ex As Exception

            Me.Cursor = Cursors.Default

            ShowError(ex, Nothing, Nothing, "")

        Finally
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' Each of these four grid events only raises DataChanged; none of them ever clears it.
    ''' </summary>
    Private Sub dgData_Change(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.ChangeEventArgs) Handles dgData.Change

        DataChanged = True

    End Sub

    Private Sub dgData_ClipboardPasting(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.ClipboardPastingEventArgs) Handles dgData.ClipboardPasting

        DataChanged = True

    End Sub

    Private Sub dgData_DragFillBlock(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.DragFillBlockEventArgs) Handles dgData.DragFillBlock

        DataChanged = True

    End Sub

    Private Sub dgData_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgData.TextChanged

        DataChanged = True

    End Sub

    ''' <summary>
    ''' The close is cancelled unless Saved returns Yes, that is, unless there were no changes, the
    ''' save succeeded, or the user chose to discard. Cancel or a failed save keeps the form open.
    ''' An exception inside Saved is shown, and the form still closes because e.Cancel stays False.
    ''' </summary>
    Private Sub frmMotifScore_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try

            If Saved() <> DialogResult.Yes Then
                e.Cancel = True
            End If

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        Finally
            StatusBar.Text = ""
        End Try
    End Sub

    ''' <summary>
    ''' Hides all seven upload items first, then shows only the item that matches the active sheet.
    ''' On the Data, Top 1 and Top 10 sheets no upload item remains visible.
    ''' </summary>
    Private Sub ctmFiles_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctmFiles.Popup

        mnuUploadMotif1Score.Visible = False
        mnuUploadPost1Score.Visible = False
        mnuUploadMotif2Score.Visible = False
        mnuUploadMotif3Score.Visible = False
        mnuUploadGap1Score.Visible = False
        mnuUploadGap2Score.Visible = False
        mnuUploadGap3Score.Visible = False

        Select Case dgData.ActiveSheetIndex

            Case SHEETS.MOTIF_1_SCORE
                mnuUploadMotif1Score.Visible = True

            Case SHEETS.POST_MOTIF_1_SCORE
                mnuUploadPost1Score.Visible = True

            Case SHEETS.MOTIF_2_SCORE
                mnuUploadMotif2Score.Visible = True

            Case SHEETS.MOTIF_3_SCORE
                mnuUploadMotif3Score.Visible = True

            Case SHEETS.GAP_SCORE_I
                mnuUploadGap1Score.Visible = True

            Case SHEETS.GAP_SCORE_II
                mnuUploadGap2Score.Visible = True

            Case SHEETS.GAP_SCORE_III
                mnuUploadGap3Score.Visible = True

        End Select

    End Sub

    ''' <summary>
    ''' Reads a tab-delimited text file into a new Motif1Score, one row per non-blank line, and
    ''' binds it to the Motif 1 sheet, replacing the rows shown there. The next three handlers
    ''' repeat these steps for their own table and sheet.
    ''' </summary>
    Private Sub mnuUploadMotif1Score_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuUploadMotif1Score.Click

        'Upload Motif-1 Score 

        Dim FileName As String
        Dim MyLine As String
        Dim MyScoreTable As New DataTables.Motif1Score
        Dim w() As String
        Dim MaxLength As Integer
        Dim dr As DataRow
        Dim sr As StreamReader
        ' Column names are POSPrefix plus the 1-based field number, the same naming LoadData, Save
        ' and InitGrid use for position columns.
        Dim sPrefix As String = MyScoreTable.POSPrefix

        Try

            ' GetFileName returns Nothing when the dialog is cancelled. Visual Basic's = treats
            ' Nothing as equal to "", so the handler exits without touching the sheet.
            FileName = GetFileName()

            If FileName = "" Then
                Exit Sub
            End If

            'Load File
            StatusBar.Text = "Loading data. Please wait..."
            sr = New StreamReader(FileName)

            ' MyLine starts as Nothing, so the first test depends on Peek. After the last line is
            ' read, Peek is -1 but MyLine is still set, so one more pass runs. That ReadLine
            ' returns Nothing, and the loop ends.
            Do While sr.Peek <> -1 Or Not IsNothing(MyLine)

                MyLine = sr.ReadLine()

                If Not IsNothing(MyLine) Then

                    MyLine = MyLine.Trim

                    ' For example, "AB\t1.5\t-2" splits into three fields: CODE gets "AB",
                    ' POSPrefix & 1 gets "1.5" and POSPrefix & 2 gets "-2". A line holding only a
                    ' code gives MaxLength 0, so the position loop does not run.
                    w = MyLine.Split(CChar(vbTab))
                    MaxLength = w.Length - 1

                    ' Lines that are blank after trimming, including lines of only spaces or tabs,
                    ' add no row.
                    If MyLine <> "" Then

                        dr = MyScoreTable.NewRow
                        dr("CODE") = w(0).Trim()

                        For kx As Integer = 1 To MaxLength
                            dr(sPrefix & kx) = w(kx).Trim()
                        Next

                        MyScoreTable.Rows.Add(dr)

                    End If

                End If

            Loop

            ' The reader is closed here and again in Finally. A second Close on a StreamReader
            ' that is already closed has no effect.
            sr.Close()

            ' Binding the new table replaces the sheet's rows as a whole; nothing from the earlier
            ' table is merged in.
            dgData.Sheets(SHEETS.MOTIF_1_SCORE).DataSource = MyScoreTable
            MotifScore1 = MyScoreTable

            ' The upload only marks the form as changed. Nothing reaches the database until Save
            ' runs.
            DataChanged = True

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        Finally
            StatusBar.Text = ""
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the Motif-1 upload, filling a PostMotif1Score bound to the sheet labelled
    ''' Motif 2 - Score.
    ''' </summary>
    Private Sub mnuUploadPost1Score_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuUploadPost1Score.Click

        'Upload Motif-2 Score 

        Dim FileName As String
        Dim MyLine As String
        Dim MyScoreTable As New DataTables.PostMotif1Score
        Dim w() As String
        Dim MaxLength As Integer
        Dim dr As DataRow
        Dim sr As StreamReader
        Dim sPrefix As String = MyScoreTable.POSPrefix

        Try

            FileName = GetFileName()

            If FileName = "" Then
                Exit Sub
            End If

            'Load File
            StatusBar.Text = "Loading data. Please wait..."
            sr = New StreamReader(FileName)

            Do While sr.Peek <> -1 Or Not IsNothing(MyLine)

                MyLine = sr.ReadLine()

                If Not IsNothing(MyLine) Then

                    MyLine = MyLine.Trim

                    w = MyLine.Split(CChar(vbTab))
                    MaxLength = w.Length - 1

                    If MyLine <> "" Then

                        dr = MyScoreTable.NewRow
                        dr("CODE") = w(0).Trim()

                        For kx As Integer = 1 To MaxLength
                            dr(sPrefix & kx) = w(kx).Trim()
                        Next

                        MyScoreTable.Rows.Add(dr)

                    End If

                End If

            Loop

            sr.Close()

            dgData.Sheets(SHEETS.POST_MOTIF_1_SCORE).DataSource = MyScoreTable
            PostMotif1Score = MyScoreTable

            DataChanged = True

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        Finally
            StatusBar.Text = ""
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Same steps again, filling a Motif2Score for the sheet labelled Motif 3 - Score.
    ''' </summary>
    Private Sub mnuUploadMotif2Score_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuUploadMotif2Score.Click

        'Upload Motif-3 Score 

        Dim FileName As String
        Dim MyLine As String
        Dim MyScoreTable As New DataTables.Motif2Score
        Dim w() As String
        Dim MaxLength As Integer
        Dim dr As DataRow
        Dim sr As StreamReader
        Dim sPrefix As String = MyScoreTable.POSPrefix

        Try

            FileName = GetFileName()

            If FileName = "" Then
                Exit Sub
            End If

            'Load File
            StatusBar.Text = "Loading data. Please wait..."
            sr = New StreamReader(FileName)

            Do While sr.Peek <> -1 Or Not IsNothing(MyLine)

                MyLine = sr.ReadLine()

                If Not IsNothing(MyLine) Then

                    MyLine = MyLine.Trim

                    w = MyLine.Split(CChar(vbTab))
                    MaxLength = w.Length - 1

                    If MyLine <> "" Then

                        dr = MyScoreTable.NewRow
                        dr("CODE") = w(0).Trim()

                        For kx As Integer = 1 To MaxLength
                            dr(sPrefix & kx) = w(kx).Trim()
                        Next

                        MyScoreTable.Rows.Add(dr)

                    End If

                End If

            Loop

            sr.Close()

            dgData.Sheets(SHEETS.MOTIF_2_SCORE).DataSource = MyScoreTable
            MotifScore2 = MyScoreTable

            DataChanged = True

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        Finally
            StatusBar.Text = ""
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Same steps again, filling a Motif3Score for the sheet labelled Motif 4 - Score.
    ''' </summary>
    Private Sub mnuUploadMotif3Score_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuUploadMotif3Score.Click

        'Upload Motif-4 Score 

        Dim FileName As String
        Dim MyLine As String
        Dim MyScoreTable As New DataTables.Motif3Score
        Dim w() As String
        Dim MaxLength As Integer
        Dim dr As DataRow
        Dim sr As StreamReader
        Dim sPrefix As String = MyScoreTable.POSPrefix

        Try

            FileName = GetFileName()

            If FileName = "" Then
                Exit Sub
            End If

            'Load File
            StatusBar.Text = "Loading data. Please wait..."
            sr = New StreamReader(FileName)

            Do While sr.Peek <> -1 Or Not IsNothing(MyLine)

                MyLine = sr.ReadLine()

                If Not IsNothing(MyLine) Then

                    MyLine = MyLine.Trim

                    w = MyLine.Split(CChar(vbTab))
                    MaxLength = w.Length - 1

                    If MyLine <> "" Then

                        dr = MyScoreTable.NewRow
                        dr("CODE") = w(0).Trim()

                        For kx As Integer = 1 To MaxLength
                            dr(sPrefix & kx) = w(kx).Trim()
                        Next

                        MyScoreTable.Rows.Add(dr)

                    End If

                End If

            Loop

            sr.Close()

            dgData.Sheets(SHEETS.MOTIF_3_SCORE).DataSource = MyScoreTable
            MotifScore3 = MyScoreTable

            DataChanged = True

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        Finally
            StatusBar.Text = ""
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' The three gap menu items share UploadGapScore and differ only in the target sheet index.
    ''' </summary>
    Private Sub mnuUploadGap1Score_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuUploadGap1Score.Click

        'Upload Gap 1-2
        Call UploadGapScore(SHEETS.GAP_SCORE_I)

    End Sub

    Private Sub mnuUploadGap2Score_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuUploadGap2Score.Click

        'Upload Gap 2-3
        Call UploadGapScore(SHEETS.GAP_SCORE_II)

    End Sub

    Private Sub mnuUploadGap3Score_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles mnuUploadGap3Score.Click

        'Upload Gap 3-4
        Call UploadGapScore(SHEETS.GAP_SCORE_III)

    End Sub

    ''' <summary>
    ''' Ticks FLAGGED on every row of the table bound to the Data sheet, and the grid shows the
    ''' change through that binding. The flags reach the database only when Save calls UpdateMData
    ''' for each row.
    ''' </summary>
    Private Sub cmdCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckAll.Click

        Dim dt As New MotifData

        Try

            ' The cast replaces the New MotifData above with the sheet's own table, so rows change
            ' in place. If the sheet holds another type, the cast throws and the error is shown.
            dt = CType(dgData.Sheets(SHEETS.DATA).DataSource, MotifData)

            For Each dr As DataRow In dt.Rows
                dr("FLAGGED") = True
            Next

            DataChanged = True

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        End Try

    End Sub

    ''' <summary>
    ''' Works like Check All but clears FLAGGED on every row.
    ''' </summary>
    Private Sub cmdUncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUncheckAll.Click

        Dim dt As New MotifData

        Try

            dt = CType(dgData.Sheets(SHEETS.DATA).DataSource, MotifData)

            For Each dr As DataRow In dt.Rows
                dr("FLAGGED") = False
            Next

            DataChanged = True

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        End Try

    End Sub

#Region " Methods "

    ''' <summary>
    ''' Builds the path of a Temp folder under the application folder. A backslash is added first
    ''' when StartupPath lacks one, and the folder is created when missing, so the result always
    ''' ends in a backslash.
    ''' </summary>
    Private Function TempPath() As String

        Dim sPath As String

        sPath = Application.StartupPath

        If sPath.Substring(sPath.Length - 1) <> "\" Then
            sPath &= "\"
        End If

        sPath &= "Temp\"

        If Not Directory.Exists(sPath) Then
            Directory.CreateDirectory(sPath)
        End If

        Return sPath

    End Function

    ''' <summary>
    ''' The data-set list is filled first. InitGrid with no arguments then binds an empty table to
    ''' every sheet.
    ''' </summary>
    Private Sub InitForm()

        FillMotifDataHeaders()
        InitGrid()

    End Sub

    ''' <summary>
    ''' Rebuilds the data-set list from GetMotifDataHeader while trying to keep the current choice.
    ''' The selected ID is read before the list is cleared and looked up again afterwards.
    ''' </summary>
    Private Sub FillMotifDataHeaders()

        Dim dt As DataTable
        Dim SelectedID As Integer
        Dim dr As DataRow
        Dim Gateway As New MData

        Try

            If cboDataSet.SelectedIndex <> -1 Then
                ' SelectedID stays 0 when nothing is selected, and an ID of 0 is never looked up
                ' below.
                SelectedID = CInt(cboDataSet.SelectedItem.DataValue)
            End If

            dt = Gateway.GetMotifDataHeader()

            cboDataSet.Items.Clear()
            For Each dr In dt.Rows
                ' Each item shows DESCRIPTION and carries HEADER_ID as its value, which Refresh,
                ' Save and Find Motif(s) read back through DataValue.
                cboDataSet.Items.Add(New Utils.MotifHeadeComboItem(CStr(dr("DESCRIPTION")), CInt(dr("HEADER_ID")), Nothing))
            Next

            If SelectedID > 0 Then
                cboDataSet.SuppressSelectedIndexChanged = True
                ' SuppressSelectedIndexChanged is raised around this lookup and lowered right
                ' after, and the saved ID is looked up as text.
                cboDataSet.FindByValue(CStr(SelectedID), False)
                cboDataSet.SuppressSelectedIndexChanged = False
            End If

            ' The first set is chosen only when no earlier choice was found again.
            If cboDataSet.SelectedIndex = -1 AndAlso cboDataSet.Items.Count > 0 Then
                cboDataSet.SelectedIndex = 0
            End If

            ' Both buttons follow whether any set is selected, so an empty list leaves Save and
            ' Find Motif(s) disabled.
            cmdSave.Enabled = (cboDataSet.SelectedIndex <> -1)
            cmdFindMotif.Enabled = (cboDataSet.SelectedIndex <> -1)

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        Finally
            ' Finally disposes the gateway on every path, including when GetMotifDataHeader
            ' throws.
            Gateway.Dispose()
            Gateway = Nothing
            dt = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Loads one data set into every sheet. The score and gap tables are read once. Motif data and
    ''' motif rows are read for each ID range in dtBreakup, and each range is rebuilt into the grid
    ''' with InitGrid. In export mode each range is also written to its own Excel file, and the grid
    ''' ends up showing the last range.
    ''' </summary>
    Private Sub LoadData(ByVal inHeaderID As Integer, ByVal Description As String, _
        ByVal Data As String, ByVal Flagged As Boolean)

        Dim ExportIntoMultipleFiles As Boolean
        Dim dt As DataTable
        Dim Gateway As New MData
        Dim dtMotifData As New MotifData
        Dim dtMotif As New Motif
        Dim dtTopOneMotif As New Motif
        Dim dtMotif1Score As New Motif1Score
        Dim dtPostMotifScore1 As New PostMotif1Score
        Dim dtMotif2Score As New Motif2Score
        Dim dtMotif3Score As New Motif3Score
        Dim dtGapScoring1 As New GapScore
        Dim dtGapScoring2 As New GapScore
        Dim dtGapScoring3 As New GapScore
        Dim dtBreakup As New Breakup
        Dim SheetCount As Integer = 0
        Dim dr As DataRow
        Dim sFileName As String
        Dim sTmp As New StringBuilder
        Dim PosCount As Integer

        Try

            StatusBar.Text = "Loading Data..."

            'Get Record Count
            PosCount = Gateway.FindMotifCount(inHeaderID)

            ' dtBreakup starts with one placeholder row holding whatever a new Breakup row
            ' contains. The range loop below therefore runs exactly once unless the export branch
            ' replaces the table.
            dr = dtBreakup.NewRow()
            dtBreakup.Rows.Add(dr)

            ' A large set can be exported instead of shown. At or above MAX_EXCEL_ROW_COUNT
            ' records the user is asked; a No answer, or no folder chosen, keeps the single-pass
            ' load into the grid.
            If PosCount >= Constants.Settings.MAX_EXCEL_ROW_COUNT Then
                If MessageBox.Show("You are trying to view " & CStr(PosCount) & " record(s) which will slow down the system. Do you wish to Export this data to Excel instead? " & vbCrLf & "If you choose Yes, the data will be Exported into multiple Excel file(s)!", "Confirm Action", MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question) = DialogResult.Yes Then

                    sFileName = Me.FolderBrowser1.BrowseForFolder("Select a Folder to save", Me)

                    ' Null characters are stripped from the returned folder name. A name without a
                    ' trailing backslash gets one, so file names can be appended directly.
                    sTmp.Append(sFileName.Replace(vbNullChar, ""))

                    If sTmp.ToString() <> "" Then

                        If sTmp.ToString().Substring(sTmp.ToString().Length - 1, 1) <> "\" Then
                            sTmp.Append("\")
                        End If

                        ExportIntoMultipleFiles = True

                        ' One row per START_ID/END_ID pair from GetBreakupByID replaces the
                        ' placeholder, so each pair becomes one pass and one file.
                        dt = Gateway.GetBreakupByID(inHeaderID)
                        dtBreakup = New Breakup
                        For Each drPositions As DataRow In dt.Rows
                            dr = dtBreakup.NewRow()
                            dr("START_ID") = drPositions("START_ID")
                            dr("END_ID") = drPositions("END_ID")
                            dtBreakup.Rows.Add(dr)
                        Next

                        dt = Nothing

                    End If

                End If

            End If

            ' DoEvents lets the form repaint after the message and folder dialogs, before the long
            ' reads start.
            System.Windows.Forms.Application.DoEvents()

            'Get Motif-1 Score
            StatusBar.Text = "Loading Motif-1 Score..."
            ' Score rows are copied column by column into typed tables: CODE plus POSPrefix & 1 up
            ' to MaxPosition. A query result missing any of those columns throws, and the load
            ' stops in the Catch.
            dt = Gateway.GetMotif1Score(inHeaderID, UserID)

            For Each drMotif As DataRow In dt.Rows

                dr = dtMotif1Score.NewRow
                dr("CODE") = drMotif("CODE")

                For kx As Integer = 1 To dtMotif1Score.MaxPosition
                    dr(dtMotif1Score.POSPrefix & CStr(kx)) = drMotif(dtMotif1Score.POSPrefix & CStr(kx))
                Next

                dtMotif1Score.Rows.Add(dr)

            Next

            'Get Motif-2 Score
            StatusBar.Text = "Loading Motif-2 ..."
            ' Post-motif-1 scores are shown as Motif 2, so the status text follows the grid
            ' labels, not the gateway method name.
            dt = Gateway.GetPost1Score(inHeaderID, UserID)

            For Each drMotif As DataRow In dt.Rows

                dr = dtPostMotifScore1.NewRow
                dr("CODE") = drMotif("CODE")

                For kx As Integer = 1 To dtPostMotifScore1.MaxPosition
                    dr(dtPostMotifScore1.POSPrefix & CStr(kx)) = drMotif(dtPostMotifScore1.POSPrefix & CStr(kx))
                Next

                dtPostMotifScore1.Rows.Add(dr)

            Next

            'Get Motif-3 Score
            StatusBar.Text = "Loading Motif-3 Score..."

            dt = Gateway.GetMotif2Score(inHeaderID, UserID)

            For Each drMotif As DataRow In dt.Rows

                dr = dtMotif2Score.NewRow
                dr("CODE") = drMotif("CODE")

                For kx As Integer = 1 To dtMotif2Score.MaxPosition
                    dr(dtMotif2Score.POSPrefix & CStr(kx)) = drMotif(dtMotif2Score.POSPrefix & CStr(kx))
                Next

                dtMotif2Score.Rows.Add(dr)

            Next

            'Get Motif-4 Score
            StatusBar.Text = "Loading Motif-4 Score..."
            dt = Gateway.GetMotif3Score(inHeaderID, UserID)

            For Each drMotif As DataRow In dt.Rows

                dr = dtMotif3Score.NewRow
                dr("CODE") = drMotif("CODE")

                For kx As Integer = 1 To dtMotif3Score.MaxPosition
                    dr(dtMotif3Score.POSPrefix & CStr(kx)) = drMotif(dtMotif3Score.POSPrefix & CStr(kx))
                Next

                dtMotif3Score.Rows.Add(dr)

            Next

            'Gap Score I
            StatusBar.Text = "Loading Gap-I Score..."
            ' Gap tables carry only GAP and SCORE. All three are loaded the same way, and each
            ' goes to its own gap sheet.
            dt = Gateway.GetGapScoring_1(inHeaderID, UserID)

            For Each drGapScore As DataRow In dt.Rows

                dr = dtGapScoring1.NewRow
                dr("GAP") = drGapScore("GAP")
                dr("SCORE") = drGapScore("SCORE")
                dtGapScoring1.Rows.Add(dr)

            Next

            'Gap Score II
            StatusBar.Text = "Loading Gap-II Score..."
            dt = Gateway.GetGapScoring_2(inHeaderID, UserID)

            For Each drGapScore As DataRow In dt.Rows

                dr = dtGapScoring2.NewRow
                dr("GAP") = drGapScore("GAP")
                dr("SCORE") = drGapScore("SCORE")
                dtGapScoring2.Rows.Add(dr)

            Next

            'Gap Score III
            StatusBar.Text = "Loading Gap-III Score..."
            dt = Gateway.GetGapScoring_3(inHeaderID, UserID)

            For Each drGapScore As DataRow In dt.Rows

                dr = dtGapScoring3.NewRow
                dr("GAP") = drGapScore("GAP")
                dr("SCORE") = drGapScore("SCORE")
                dtGapScoring3.Rows.Add(dr)

            Next

            ' One pass per breakup row. The score and gap tables built above are reused unchanged
            ' in every pass.
            For Each drPositions As DataRow In dtBreakup.Rows

                ' Each range starts empty, so each file holds its own range only.
                dtMotifData.Clear()
                dtMotif.Clear()
                dtTopOneMotif.Clear()

                ' Rows come from GetMotifData with this range's START_ID and END_ID and the
                ' description, data and flagged filters that Refresh passed in.
                dt = Gateway.GetMotifData(inHeaderID, Description, Data, _
                    Flagged, CInt(drPositions("START_ID")), CInt(drPositions("END_ID")))

                For Each drMotifData As DataRow In dt.Rows

                    dr = dtMotifData.NewRow
                    dr("ID") = drMotifData("ID")
                    ' Only a FLAGGED value equal to "Y" becomes True; any other value, such as
                    ' "N", becomes False, which is what the check box column displays.
                    dr("FLAGGED") = IIf(drMotifData("FLAGGED") = "Y", True, False)
                    dr("DESCRIPTION") = drMotifData("DESCRIPTION")
                    dr("PROTEIN_NAME") = drMotifData("PROTEIN_NAME")
                    dr("DATA") = drMotifData("DATA")
                    dtMotifData.Rows.Add(dr)

                Next

                StatusBar.Text = "Loading Motif's..."
                dt = Gateway.GetMotif(inHeaderID, UserID, _
                    Description, Data, Flagged, CInt(drPositions("START_ID")), CInt(drPositions("END_ID")))


                ' Each motif row is mapped from the query's column names to the grid table's
                ' names, for example M1_START_POS to MOTIF_1_START, POST_1 to POST_MOTIF_1 and
                ' GAP_1_SCORE to GAP_SCORE_1.
                For Each drMotif As DataRow In dt.Rows

                    dr = dtMotif.NewRow()
                    dr("ID") = drMotif("ID")
                    dr("FLAGGED") = IIf(drMotif("FLAGGED") = "Y", True, False)
                    dr("DESCRIPTION") = drMotif("DESCRIPTION")
                    dr("PROTEIN_NAME") = drMotif("PROTEIN_NAME")

                    dr("DATA") = drMotif("DATA")

                    dr("MOTIF_1_START") = drMotif("M1_START_POS")
                    dr("MOTIF_1") = drMotif("MOTIF_1")
                    dr("SCORE_1") = drMotif("M1_SCORE")

                    dr("POST_MOTIF_1_START") = drMotif("P1_START_POS")
                    dr("POST_MOTIF_1") = drMotif("POST_1")

                    dr("POST_SCORE_1") = drMotif("P1_SCORE")

                    dr("GAP_1") = drMotif("GAP_1")
                    dr("GAP_SCORE_1") = drMotif("GAP_1_SCORE")

                    dr("MOTIF_2_START") = drMotif("M2_START_POS")
                    dr("MOTIF_2") = drMotif("MOTIF_2")
                    dr("SCORE_2") = drMotif("M2_SCORE")
                    dr("GAP_2") = drMotif("GAP_2")
                    dr("GAP_SCORE_2") = drMotif("GAP_2_SCORE")

                    dr("MOTIF_3_START") = drMotif("M3_START_POS")
                    dr("MOTIF_3") = drMotif("MOTIF_3")
                    dr("SCORE_3") = drMotif("M3_SCORE")

                    dr("GAP_3") = drMotif("GAP_3")
                    dr("GAP_SCORE_3") = drMotif("GAP_3_SCORE")

                    dr("TOTAL_SCORE") = drMotif("TOTAL_SCORE")
                    dr("RANK") = drMotif("RANK")

                    dtMotif.Rows.Add(dr)

                    ' Rows whose RANK comes out as 1 through CheckNullReturnInteger are copied
                    ' again into dtTopOneMotif, so each such row appears on both the Top 1 and the
                    ' Top 10 sheet.
                    If CheckNullReturnInteger(drMotif("RANK")) = 1 Then

                        dr = dtTopOneMotif.NewRow()
                        dr("ID") = drMotif("ID")
                        dr("FLAGGED") = IIf(drMotif("FLAGGED") = "Y", True, False)
                        dr("DESCRIPTION") = drMotif("DESCRIPTION")
                        dr("PROTEIN_NAME") = drMotif("PROTEIN_NAME")

                        dr("DATA") = drMotif("DATA")

                        dr("MOTIF_1_START") = drMotif("M1_START_POS")
                        dr("MOTIF_1") = drMotif("MOTIF_1")
                        dr("SCORE_1") = drMotif("M1_SCORE")

                        dr("POST_MOTIF_1_START") = drMotif("P1_START_POS")
                        dr("POST_MOTIF_1") = drMotif("POST_1")

                        dr("POST_SCORE_1") = drMotif("P1_SCORE")

                        dr("GAP_1") = drMotif("GAP_1")
                        dr("GAP_SCORE_1") = drMotif("GAP_1_SCORE")

                        dr("MOTIF_2_START") = drMotif("M2_START_POS")
                        dr("MOTIF_2") = drMotif("MOTIF_2")
                        dr("SCORE_2") = drMotif("M2_SCORE")
                        dr("GAP_2") = drMotif("GAP_2")
                        dr("GAP_SCORE_2") = drMotif("GAP_2_SCORE")

                        dr("MOTIF_3_START") = drMotif("M3_START_POS")
                        dr("MOTIF_3") = drMotif("MOTIF_3")
                        dr("SCORE_3") = drMotif("M3_SCORE")

                        dr("GAP_3") = drMotif("GAP_3")
                        dr("GAP_SCORE_3") = drMotif("GAP_3_SCORE")

                        dr("TOTAL_SCORE") = drMotif("TOTAL_SCORE")
                        dr("RANK") = drMotif("RANK")

                        dtTopOneMotif.Rows.Add(dr)

                    End If

                Next

                StatusBar.Text = "Setting up the Grid..."
                ' InitGrid resets every sheet, so the grid is rebuilt from scratch for each range.
                ' In export mode the export below reads it straight afterwards.
                InitGrid(dtMotif, dtTopOneMotif, dtMotifData, dtMotif1Score, dtPostMotifScore1, _
                    dtMotif2Score, dtMotif3Score, dtGapScoring1, dtGapScoring2, dtGapScoring3)
                HeaderID = inHeaderID

                If ExportIntoMultipleFiles Then

                    SheetCount += 1
                    ' Files are numbered with the format "00#", so pass 1 writes "001 - " plus the
                    ' form title plus ".xls", and pass 12 writes "012 - " and so on, into the
                    ' chosen folder.
                    sFileName = sTmp.ToString() & Format(SheetCount, "00#") & " - " & Me.Text & ".xls"
                    StatusBar.Text = "Exporting data to " & sFileName & "..."
                    Call ExportToExcel("", dgData, sfdExport, sFileName)
                    System.Windows.Forms.Application.DoEvents()

                End If

            Next

        Catch ex As Exception
            ' An error in any pass stops the remaining passes. The grid keeps whatever the last
            ' completed InitGrid bound, and HeaderID keeps its earlier value if no pass completed.
            ShowError(ex, Nothing, Nothing, "")

        Finally
            dt = Nothing
            Gateway.Dispose()
            Gateway = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Writes the flags and all score tables for HeaderID in one transaction: stored scores are
    ''' deleted, flags are updated row by row, then every score and gap row is inserted. Returns Yes
    ''' after the commit, or No after rolling back and showing the error; Saved, Find Motif(s) and
    ''' closing all act on that result.
    ''' </summary>
    Private Function Save() As DialogResult

        Dim TransactionOpen As Boolean
        Dim dt As New MotifData
        Dim Motif1 As New Motif1Score
        Dim Post1 As New PostMotif1Score
        Dim Motif2 As New Motif2Score
        Dim Motif3 As New Motif3Score
        Dim Motif1GapScore As New GapScore
        Dim Motif2GapScore As New GapScore
        Dim Motif3GapScore As New GapScore
        Dim Gateway As New MData
        Dim sM1_Position_1, sM1_Position_2, sM1_Position_3 As String
        Dim sM1_Position_4, sM1_Position_5, sM1_Position_6 As String
        Dim sM1_Position_7, sM1_Position_8, sM1_Position_9 As String
        Dim sM1_Position_10, sM1_Position_11, sM1_Position_12 As String
        Dim sM1_Position_13, sM1_Position_14, sM1_Position_15 As String
        Dim sM1_Position_16, sM1_Position_17, sM1_Position_18 As String
        Dim sM1_Position_19, sM1_Position_20, sM1_Position_21 As String
        Dim sM1_Position_22, sM1_Position_23, sM1_Position_24 As String
        Dim sM1_Position_25, sM1_Position_26, sM1_Position_27 As String
        Dim sM1_Position_28, sM1_Position_29, sM1_Position_30 As String

        Try


            Me.Cursor = Cursors.WaitCursor


            ' The thirty position column names are built once from Motif1Score's POSPrefix and
            ' then read from all four score tables, so a table without any one of these columns
            ' makes its insert throw.
            sM1_Position_1 = Motif1.POSPrefix & "1"
            sM1_Position_2 = Motif1.POSPrefix & "2"
            sM1_Position_3 = Motif1.POSPrefix & "3"
            sM1_Position_4 = Motif1.POSPrefix & "4"
            sM1_Position_5 = Motif1.POSPrefix & "5"
            sM1_Position_6 = Motif1.POSPrefix & "6"
            sM1_Position_7 = Motif1.POSPrefix & "7"
            sM1_Position_8 = Motif1.POSPrefix & "8"
            sM1_Position_9 = Motif1.POSPrefix & "9"
            sM1_Position_10 = Motif1.POSPrefix & "10"
            sM1_Position_11 = Motif1.POSPrefix & "11"
            sM1_Position_12 = Motif1.POSPrefix & "12"
            sM1_Position_13 = Motif1.POSPrefix & "13"
            sM1_Position_14 = Motif1.POSPrefix & "14"
            sM1_Position_15 = Motif1.POSPrefix & "15"
            sM1_Position_16 = Motif1.POSPrefix & "16"
            sM1_Position_17 = Motif1.POSPrefix & "17"
            sM1_Position_18 = Motif1.POSPrefix & "18"
            sM1_Position_19 = Motif1.POSPrefix & "19"
            sM1_Position_20 = Motif1.POSPrefix & "20"
            sM1_Position_21 = Motif1.POSPrefix & "21"
            sM1_Position_22 = Motif1.POSPrefix & "22"
            sM1_Position_23 = Motif1.POSPrefix & "23"
            sM1_Position_24 = Motif1.POSPrefix & "24"
            sM1_Position_25 = Motif1.POSPrefix & "25"
            sM1_Position_26 = Motif1.POSPrefix & "26"
            sM1_Position_27 = Motif1.POSPrefix & "27"
            sM1_Position_28 = Motif1.POSPrefix & "28"
            sM1_Position_29 = Motif1.POSPrefix & "29"
            sM1_Position_30 = Motif1.POSPrefix & "30"

            ' The shared connection and transaction cover every delete and insert below, so the
            ' Catch can roll all of them back together.
            Gateway.OpenSharedConnection()

            Gateway.BeginTransaction()


            ' TransactionOpen is cleared straight after the commit, so a later error does not try
            ' to roll back.
            TransactionOpen = True

            ' Before any Refresh the scores belong to the selected set, as Find Motif(s) takes it.
            If HeaderID = 0 AndAlso cboDataSet.SelectedIndex <> -1 Then HeaderID = CInt(cboDataSet.SelectedItem.DataValue)

            'Delete Motif Score
            Gateway.DeleteMotifScores(HeaderID, UserID)

            ' Only ID and FLAGGED of each Data row are written back. The other columns on that
            ' sheet are locked in the grid.
            dt = CType(dgData.Sheets(SHEETS.DATA).DataSource, MotifData)

            For Each dr As DataRow In dt.Rows
                Gateway.UpdateMData(HeaderID, CInt(dr("ID")), CBool(dr("FLAGGED")))
            Next

            ' Motif1 is replaced here by the sheet's table. The New Motif1Score created at the top
            ' only supplied POSPrefix for the column names.
            Motif1 = CType(dgData.Sheets(SHEETS.MOTIF_1_SCORE).DataSource, Motif1Score)
            'Insert Motif-1 Score
            For Each drScore As DataRow In Motif1.Rows

                ' CDbl converts each position value. A blank or non-numeric cell throws, which
                ' rolls back the whole save, including the deletes and flag updates already done.
                Gateway.InsertMotif1Score(HeaderID, UserID, _
                CStr(drScore("CODE")), _
                CDbl(drScore(sM1_Position_1)), _
                CDbl(drScore(sM1_Position_2)), _
                CDbl(drScore(sM1_Position_3)), _
                CDbl(drScore(sM1_Position_4)), _
                CDbl(drScore(sM1_Position_5)), _
                CDbl(drScore(sM1_Position_6)), _
                CDbl(drScore(sM1_Position_7)), _
                CDbl(drScore(sM1_Position_8)), _
                CDbl(drScore(sM1_Position_9)), _
                CDbl(drScore(sM1_Position_10)), _
                CDbl(drScore(sM1_Position_11)), _
                CDbl(drScore(sM1_Position_12)), _
                CDbl(drScore(sM1_Position_13)), _
                CDbl(drScore(sM1_Position_14)), _
                CDbl(drScore(sM1_Position_15)), _
                CDbl(drScore(sM1_Position_16)), _
                CDbl(drScore(sM1_Position_17)), _
                CDbl(drScore(sM1_Position_18)), _
                CDbl(drScore(sM1_Position_19)), _
                CDbl(drScore(sM1_Position_20)), _
                CDbl(drScore(sM1_Position_21)), _
                CDbl(drScore(sM1_Position_22)), _
                CDbl(drScore(sM1_Position_23)), _
                CDbl(drScore(sM1_Position_24)), _
                CDbl(drScore(sM1_Position_25)), _
                CDbl(drScore(sM1_Position_26)), _
                CDbl(drScore(sM1_Position_27)), _
                CDbl(drScore(sM1_Position_28)), _
                CDbl(drScore(sM1_Position_29)), _
                CDbl(drScore(sM1_Position_30)))

            Next

            ' PostMotif1Score rows go through InsertPost1Score, reading the same thirty position
            ' names.
            Post1 = CType(dgData.Sheets(SHEETS.POST_MOTIF_1_SCORE).DataSource, PostMotif1Score)
            'Insert Motif-2 Score
            For Each drScore As DataRow In Post1.Rows

                Gateway.InsertPost1Score(HeaderID, UserID, _
                CStr(drScore("CODE")), _
                CDbl(drScore(sM1_Position_1)), _
                CDbl(drScore(sM1_Position_2)), _
                CDbl(drScore(sM1_Position_3)), _
                CDbl(drScore(sM1_Position_4)), _
                CDbl(drScore(sM1_Position_5)), _
                CDbl(drScore(sM1_Position_6)), _
                CDbl(drScore(sM1_Position_7)), _
                CDbl(drScore(sM1_Position_8)), _
                CDbl(drScore(sM1_Position_9)), _
                CDbl(drScore(sM1_Position_10)), _
                CDbl(drScore(sM1_Position_11)), _
                CDbl(drScore(sM1_Position_12)), _
                CDbl(drScore(sM1_Position_13)), _
                CDbl(drScore(sM1_Position_14)), _
                CDbl(drScore(sM1_Position_15)), _
                CDbl(drScore(sM1_Position_16)), _
                CDbl(drScore(sM1_Position_17)), _
                CDbl(drScore(sM1_Position_18)), _
                CDbl(drScore(sM1_Position_19)), _
                CDbl(drScore(sM1_Position_20)), _
                CDbl(drScore(sM1_Position_21)), _
                CDbl(drScore(sM1_Position_22)), _
                CDbl(drScore(sM1_Position_23)), _
                CDbl(drScore(sM1_Position_24)), _
                CDbl(drScore(sM1_Position_25)), _
                CDbl(drScore(sM1_Position_26)), _
                CDbl(drScore(sM1_Position_27)), _
                CDbl(drScore(sM1_Position_28)), _
                CDbl(drScore(sM1_Position_29)), _
                CDbl(drScore(sM1_Position_30)))

            Next


            Motif2 = CType(dgData.Sheets(SHEETS.MOTIF_2_SCORE).DataSource, Motif2Score)
            'Insert Motif-3 Score
            For Each drScore As DataRow In Motif2.Rows

                Gateway.InsertMotif2Score(HeaderID, UserID, _
                CStr(drScore("CODE")), _
                CDbl(drScore(sM1_Position_1)), _
                CDbl(drScore(sM1_Position_2)), _
                CDbl(drScore(sM1_Position_3)), _
                CDbl(drScore(sM1_Position_4)), _
                CDbl(drScore(sM1_Position_5)), _
                CDbl(drScore(sM1_Position_6)), _
                CDbl(drScore(sM1_Position_7)), _
                CDbl(drScore(sM1_Position_8)), _
                CDbl(drScore(sM1_Position_9)), _
                CDbl(drScore(sM1_Position_10)), _
                CDbl(drScore(sM1_Position_11)), _
                CDbl(drScore(sM1_Position_12)), _
                CDbl(drScore(sM1_Position_13)), _
                CDbl(drScore(sM1_Position_14)), _
                CDbl(drScore(sM1_Position_15)), _
                CDbl(drScore(sM1_Position_16)), _
                CDbl(drScore(sM1_Position_17)), _
                CDbl(drScore(sM1_Position_18)), _
                CDbl(drScore(sM1_Position_19)), _
                CDbl(drScore(sM1_Position_20)), _
                CDbl(drScore(sM1_Position_21)), _
                CDbl(drScore(sM1_Position_22)), _
                CDbl(drScore(sM1_Position_23)), _
                CDbl(drScore(sM1_Position_24)), _
                CDbl(drScore(sM1_Position_25)), _
                CDbl(drScore(sM1_Position_26)), _
                CDbl(drScore(sM1_Position_27)), _
                CDbl(drScore(sM1_Position_28)), _
                CDbl(drScore(sM1_Position_29)), _
                CDbl(drScore(sM1_Position_30)))

            Next


            Motif3 = CType(dgData.Sheets(SHEETS.MOTIF_3_SCORE).DataSource, Motif3Score)
            'Insert Motif-4 Score
            For Each drScore As DataRow In Motif3.Rows

                Gateway.InsertMotif3Score(HeaderID, UserID, _
               CStr(drScore("CODE")), _
               CDbl(drScore(sM1_Position_1)), _
               CDbl(drScore(sM1_Position_2)), _
               CDbl(drScore(sM1_Position_3)), _
               CDbl(drScore(sM1_Position_4)), _
               CDbl(drScore(sM1_Position_5)), _
               CDbl(drScore(sM1_Position_6)), _
               CDbl(drScore(sM1_Position_7)), _
               CDbl(drScore(sM1_Position_8)), _
               CDbl(drScore(sM1_Position_9)), _
               CDbl(drScore(sM1_Position_10)), _
               CDbl(drScore(sM1_Position_11)), _
               CDbl(drScore(sM1_Position_12)), _
               CDbl(drScore(sM1_Position_13)), _
               CDbl(drScore(sM1_Position_14)), _
               CDbl(drScore(sM1_Position_15)), _
               CDbl(drScore(sM1_Position_16)), _
               CDbl(drScore(sM1_Position_17)), _
               CDbl(drScore(sM1_Position_18)), _
               CDbl(drScore(sM1_Position_19)), _
               CDbl(drScore(sM1_Position_20)), _
               CDbl(drScore(sM1_Position_21)), _
               CDbl(drScore(sM1_Position_22)), _
               CDbl(drScore(sM1_Position_23)), _
               CDbl(drScore(sM1_Position_24)), _
               CDbl(drScore(sM1_Position_25)), _
               CDbl(drScore(sM1_Position_26)), _
               CDbl(drScore(sM1_Position_27)), _
               CDbl(drScore(sM1_Position_28)), _
               CDbl(drScore(sM1_Position_29)), _
               CDbl(drScore(sM1_Position_30)))

            Next

            Motif1GapScore = CType(dgData.Sheets(SHEETS.GAP_SCORE_I).DataSource, GapScore)
            'Insert Gap 1-2 score
            For Each drGapScore As DataRow In Motif1GapScore.Rows

                ' Gap rows whose SCORE equals 0 are skipped, so a zero-score gap gets no inserted
                ' row in this save.
                If Not drGapScore("SCORE") = 0 Then
                    Gateway.InsertGap1Score(HeaderID, UserID, CInt(drGapScore("GAP")), CDbl(drGapScore("SCORE")))
                End If

            Next

            Motif2GapScore = CType(dgData.Sheets(SHEETS.GAP_SCORE_II).DataSource, GapScore)
            'Insert Gap 2-3 score
            For Each drGapScore As DataRow In Motif2GapScore.Rows

                If Not drGapScore("SCORE") = 0 Then
                    Gateway.InsertGap2Score(HeaderID, UserID, CInt(drGapScore("GAP")), CDbl(drGapScore("SCORE")))
                End If

            Next

            Motif3GapScore = CType(dgData.Sheets(SHEETS.GAP_SCORE_III).DataSource, GapScore)
            'Insert Gap 3-4 score
            For Each drGapScore As DataRow In Motif3GapScore.Rows

                If Not drGapScore("SCORE") = 0 Then
                    Gateway.InsertGap3Score(HeaderID, UserID, CInt(drGapScore("GAP")), CDbl(drGapScore("SCORE")))
                End If

            Next

            ' The commit comes only after every insert. DataChanged is cleared only on this path,
            ' so a failed save keeps the form marked as changed.
            Gateway.CommitTransaction()
            TransactionOpen = False

            Gateway.CloseSharedConnection()

            DataChanged = False

            Return DialogResult.Yes

        Catch ex As Exception

            Me.Cursor = Cursors.Default

            ' No rollback is attempted once TransactionOpen is False, that is, after the commit.
            If TransactionOpen Then
                ' The rollback covers the delete, the flag updates and every insert made before
                ' the failure.
                Gateway.RollbackTransaction()
            End If

            ShowError(ex, Nothing, Nothing, "")
            ' Callers treat No as "stop": Find Motif(s) does not process, and Saved keeps the form
            ' open.
            Return DialogResult.No

        Finally
            Me.Cursor = Cursors.Default
            Motif1 = Nothing
            Post1 = Nothing
            Motif2 = Nothing
            Motif3 = Nothing
            Motif1GapScore = Nothing
            Motif2GapScore = Nothing

            Gateway.Dispose()
            Gateway = Nothing

        End Try

    End Function

#Region " Init Grid "

    ''' <summary>
    ''' Rebuilds all ten sheets and binds one table to each. Any parameter left out gets an empty
    ''' typed table, so InitGrid() with no arguments blanks the grid. The parameters are ByRef, so a
    ''' caller who passes Nothing gets back the empty table created here.
    ''' </summary>
    Private Sub InitGrid(Optional ByRef dtMotif As Motif = Nothing, _
        Optional ByRef dtTopOneMotif As Motif = Nothing, _
        Optional ByRef dtMotifData As MotifData = Nothing, _
        Optional ByRef dtScore1 As Motif1Score = Nothing, _
        Optional ByRef dtPostMotifScore1 As PostMotif1Score = Nothing, _
        Optional ByRef dtScore2 As Motif2Score = Nothing, _
        Optional ByRef dtScore3 As Motif3Score = Nothing, _
        Optional ByRef dtGapScore1 As GapScore = Nothing, _
        Optional ByRef dtGapScore2 As GapScore = Nothing, _
        Optional ByRef dtGapScore3 As GapScore = Nothing)

        Dim ckFlagged As New FarPoint.Win.Spread.CellType.CheckBoxCellType

        If IsNothing(dtMotif) Then dtMotif = New Motif
        If IsNothing(dtTopOneMotif) Then dtTopOneMotif = New Motif
        If IsNothing(dtMotifData) Then dtMotifData = New MotifData
        If IsNothing(dtScore1) Then dtScore1 = New Motif1Score
        If IsNothing(dtPostMotifScore1) Then dtPostMotifScore1 = New PostMotif1Score
        If IsNothing(dtScore2) Then dtScore2 = New Motif2Score
        If IsNothing(dtScore3) Then dtScore3 = New Motif3Score
        If IsNothing(dtGapScore1) Then dtGapScore1 = New GapScore
        If IsNothing(dtGapScore2) Then dtGapScore2 = New GapScore
        If IsNothing(dtGapScore3) Then dtGapScore3 = New GapScore

        Dim sM1_Prefix As String
        Dim kx As Integer

        ' This one prefix, taken from the Motif-1 table, names the position columns on all four
        ' score sheets.
        sM1_Prefix = dtScore1.POSPrefix

        With dgData

            'do spread layout
            .Sheets.Count = System.Enum.GetValues(GetType(SHEETS)).Length

            'Data Grid
            .Sheets(SHEETS.DATA).Reset()
            ' The Reset just above returns the sheet to default settings before it is named, so no
            ' layout or binding from an earlier load survives.
            .Sheets(SHEETS.DATA).SheetName = "Data"
            .Sheets(SHEETS.DATA).ActiveSkin = DefaultSkins.Classic2

            'Motif Grid
            .Sheets(SHEETS.MOTIF_TOP_ONE).Reset()
            .Sheets(SHEETS.MOTIF_TOP_ONE).SheetName = "Motif - Top 1"
            .Sheets(SHEETS.MOTIF_TOP_ONE).ActiveSkin = DefaultSkins.Classic2

            'Scores
            .Sheets(SHEETS.MOTIF_TOP_TEN).Reset()
            .Sheets(SHEETS.MOTIF_TOP_TEN).SheetName = "Motif - Top 10"
            .Sheets(SHEETS.MOTIF_TOP_TEN).ActiveSkin = DefaultSkins.Classic2

            .Sheets(SHEETS.MOTIF_1_SCORE).Reset()
            .Sheets(SHEETS.MOTIF_1_SCORE).SheetName = "Motif 1 - Score"
            .Sheets(SHEETS.MOTIF_1_SCORE).ActiveSkin = DefaultSkins.Classic2

            .Sheets(SHEETS.POST_MOTIF_1_SCORE).Reset()
            ' Sheet names follow the grid's numbering, one ahead of the enum after Motif 1:
            ' POST_MOTIF_1_SCORE is shown as Motif 2 and MOTIF_3_SCORE as Motif 4.
            .Sheets(SHEETS.POST_MOTIF_1_SCORE).SheetName = "Motif 2 - Score"
            .Sheets(SHEETS.POST_MOTIF_1_SCORE).ActiveSkin = DefaultSkins.Classic2

            .Sheets(SHEETS.MOTIF_2_SCORE).Reset()
            .Sheets(SHEETS.MOTIF_2_SCORE).SheetName = "Motif 3 - Score"
            .Sheets(SHEETS.MOTIF_2_SCORE).ActiveSkin = DefaultSkins.Classic2

            .Sheets(SHEETS.MOTIF_3_SCORE).Reset()
            .Sheets(SHEETS.MOTIF_3_SCORE).SheetName = "Motif 4 - Score"
            .Sheets(SHEETS.MOTIF_3_SCORE).ActiveSkin = DefaultSkins.Classic2

            'Gap Score
            .Sheets(SHEETS.GAP_SCORE_I).Reset()
            .Sheets(SHEETS.GAP_SCORE_I).SheetName = "Gap Score Motif 1-2"
            .Sheets(SHEETS.GAP_SCORE_I).ActiveSkin = DefaultSkins.Classic2

            .Sheets(SHEETS.GAP_SCORE_II).Reset()
            .Sheets(SHEETS.GAP_SCORE_II).SheetName = "Gap Score Motif 2-3"
            .Sheets(SHEETS.GAP_SCORE_II).ActiveSkin = DefaultSkins.Classic2

            .Sheets(SHEETS.GAP_SCORE_III).Reset()
            .Sheets(SHEETS.GAP_SCORE_III).SheetName = "Gap Score Motif 3-4"
            .Sheets(SHEETS.GAP_SCORE_III).ActiveSkin = DefaultSkins.Classic2

            'Main Grid Properties
            .AllowDragFill = True
            .AllowUserZoom = True
            .VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
            .GetRootWorkbook().AllowUserFormulas = False
            .EditModeReplace = True
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle


        End With

        With dgData.Sheets(SHEETS.DATA)

            ' The bound table sets the sheet's column count. Each known position is then given its
            ' DataField, label, width and lock.
            .DataSource = dtMotifData
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(DATA_COLUMNS.ID)
                .DataField = "ID"
                .Label = "ID"
                .Width = 40
                .Locked = True
                ' The ID column is shown only when DebugMode is on. The bound table keeps ID
                ' either way, and Save reads it from there.
                .Visible = DebugMode
            End With

            With .Columns(DATA_COLUMNS.FLAGGED)
                .DataField = "FLAGGED"
                .Label = " "
                .Width = 30
                ' FLAGGED is the only unlocked column on this sheet. Its check box cell writes
                ' True or False back into MotifData, which Check All, Uncheck All and Save also
                ' use.
                .Locked = False
                .AllowAutoSort = False
                .CellType = ckFlagged

            End With

            With .Columns(DATA_COLUMNS.DESCRIPTION)
                .DataField = "DESCRIPTION"
                .Label = "Description"
                .Width = 120
                .Locked = True
                .AllowAutoSort = True
            End With

            With .Columns(DATA_COLUMNS.PROTEIN_NAME)
                .DataField = "PROTEIN_NAME"
                .Label = "Protein Name"
                .Width = 120
                .Locked = True
                .AllowAutoSort = True
            End With

            With .Columns(DATA_COLUMNS.DATA)
                .DataField = "DATA"
                .Label = "Data"
                .Width = 300
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

        End With

        With dgData.Sheets(SHEETS.MOTIF_TOP_ONE)

            ' Top 1 shows only the rank-1 copies. Top 10 below shows every row GetMotif returned,
            ' so any limit on row count comes from that query.
            .DataSource = dtTopOneMotif
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(MOTIF_COLUMNS.ID)
                .DataField = "ID"
                .Label = "ID"
                .Width = 40
                .Locked = True
                .Visible = DebugMode
            End With

            With .Columns(MOTIF_COLUMNS.FLAGGED)
                .DataField = "FLAGGED"
                .Label = " "
                .Width = 30
                ' FLAGGED is locked on both Top sheets, so flags can be changed only on the Data
                ' sheet.
                .Locked = True
                .AllowAutoSort = False
                .CellType = ckFlagged

            End With

            With .Columns(MOTIF_COLUMNS.DESCRIPTION)
                .DataField = "DESCRIPTION"
                .Label = "Description"
                .Width = 120
                .Locked = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.PROTEIN_NAME)
                .DataField = "PROTEIN_NAME"
                .Label = "Protein Name"
                .Width = 120
                .Locked = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.DATA)
                .DataField = "DATA"
                .Label = "Data"
                .Width = 300
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.MOTIF_1_START)
                .DataField = "MOTIF_1_START"
                .Label = "Motif 1 (Start)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With
            With .Columns(MOTIF_COLUMNS.MOTIF_1)
                .DataField = "MOTIF_1"
                .Label = "Motif 1"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.SCORE_1)
                .DataField = "SCORE_1"
                .Label = "Motif 1 - Score"
                .Width = 60
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            'Motif-2 Start ID
            With .Columns(MOTIF_COLUMNS.POST_MOTIF_1_START)
                .DataField = "POST_MOTIF_1_START"
                .Label = "Motif 2 (Start)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With
            'Motif-2
            With .Columns(MOTIF_COLUMNS.POST_MOTIF_1)
                .DataField = "POST_MOTIF_1"
                .Label = "Motif 2"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With
            'Motif-2 Score
            With .Columns(MOTIF_COLUMNS.POST_SCORE_1)
                .DataField = "POST_SCORE_1"
                .Label = "Motif 2 Score"
                .Width = 60
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_1)
                .DataField = "GAP_1"
                .Label = "Gap (Motif 1 & Motif 2)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_SCORE_1)
                .DataField = "GAP_SCORE_1"
                .Label = "Gap Score"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            'Motif-3 Start ID
            With .Columns(MOTIF_COLUMNS.MOTIF_2_START)
                .DataField = "MOTIF_2_START"
                .Label = "Motif 3 (Start)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            'Motif-3
            With .Columns(MOTIF_COLUMNS.MOTIF_2)
                .DataField = "MOTIF_2"
                .Label = "Motif 3"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            'Motif-3 Score
            With .Columns(MOTIF_COLUMNS.SCORE_2)
                .DataField = "SCORE_2"
                .Label = "Motif 3 Score"
                .Width = 60
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_2)
                .DataField = "GAP_2"
                .Label = "Gap (Motif-2 & 3)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_SCORE_2)
                .DataField = "GAP_SCORE_2"
                .Label = "Gap Score"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.MOTIF_3_START)
                .DataField = "MOTIF_3_START"
                .Label = "Motif 4 Start"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With


            With .Columns(MOTIF_COLUMNS.MOTIF_3)
                .DataField = "MOTIF_3"
                .Label = "Motif 4"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.SCORE_3)
                .DataField = "SCORE_3"
                .Label = "Motif 4 Score"
                .Width = 60
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With


            With .Columns(MOTIF_COLUMNS.GAP_3)
                .DataField = "GAP_3"
                .Label = "Gap (Motif-3 & 4)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_SCORE_3)
                .DataField = "GAP_SCORE_3"
                .Label = "Gap Score"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.TOTAL_SCORE)
                .DataField = "TOTAL_SCORE"
                .Label = "Total Score"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.RANK)
                .DataField = "RANK"
                .Label = "Rank"
                .Width = 50
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

        End With

        With dgData.Sheets(SHEETS.MOTIF_TOP_TEN)

            ' Bound to the full motif table: every row for the range, of every rank.
            .DataSource = dtMotif
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(MOTIF_COLUMNS.ID)
                .DataField = "ID"
                .Label = "ID"
                .Width = 40
                .Locked = True
                .Visible = DebugMode
            End With

            With .Columns(MOTIF_COLUMNS.FLAGGED)
                .DataField = "FLAGGED"
                .Label = " "
                .Width = 30
                .Locked = True
                .AllowAutoSort = False
                .CellType = ckFlagged

            End With

            With .Columns(MOTIF_COLUMNS.DESCRIPTION)
                .DataField = "DESCRIPTION"
                .Label = "Description"
                .Width = 120
                .Locked = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.PROTEIN_NAME)
                .DataField = "PROTEIN_NAME"
                .Label = "Protein Name"
                .Width = 120
                .Locked = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.DATA)
                .DataField = "DATA"
                .Label = "Data"
                .Width = 300
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.MOTIF_1_START)
                .DataField = "MOTIF_1_START"
                .Label = "Motif 1 (Start)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.MOTIF_1)
                .DataField = "MOTIF_1"
                .Label = "Motif 1"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.SCORE_1)
                .DataField = "SCORE_1"
                .Label = "Motif 1 - Score"
                .Width = 60
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            'Motif-2 Start ID
            With .Columns(MOTIF_COLUMNS.POST_MOTIF_1_START)
                .DataField = "POST_MOTIF_1_START"
                .Label = "Motif 2 (Start)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With
            'Motif-2
            With .Columns(MOTIF_COLUMNS.POST_MOTIF_1)
                .DataField = "POST_MOTIF_1"
                .Label = "Motif 2"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With
            'Motif-2 Score
            With .Columns(MOTIF_COLUMNS.POST_SCORE_1)
                .DataField = "POST_SCORE_1"
                .Label = "Motif 2 Score"
                .Width = 60
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_1)
                .DataField = "GAP_1"
                .Label = "Gap (Motif 1 &  2)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_SCORE_1)
                .DataField = "GAP_SCORE_1"
                .Label = "Gap Score"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            'Motif-3 Start ID
            With .Columns(MOTIF_COLUMNS.MOTIF_2_START)
                .DataField = "MOTIF_2_START"
                .Label = "Motif 3 (Start)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            'Motif-3
            With .Columns(MOTIF_COLUMNS.MOTIF_2)
                .DataField = "MOTIF_2"
                .Label = "Motif 3"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            'Motif-3 Score
            With .Columns(MOTIF_COLUMNS.SCORE_2)
                .DataField = "SCORE_2"
                .Label = "Motif 3 Score"
                .Width = 60
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_2)
                .DataField = "GAP_2"
                .Label = "Gap (Motif 2 & 3)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_SCORE_2)
                .DataField = "GAP_SCORE_2"
                .Label = "Gap Score"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.MOTIF_3_START)
                .DataField = "MOTIF_3_START"
                .Label = "Motif 4 Start"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.MOTIF_3)
                .DataField = "MOTIF_3"
                .Label = "Motif 4"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.SCORE_3)
                .DataField = "SCORE_3"
                .Label = "Motif 4 Score"
                .Width = 60
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_3)
                .DataField = "GAP_3"
                .Label = "Gap (Motif 3 & 4)"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.GAP_SCORE_3)
                .DataField = "GAP_SCORE_3"
                .Label = "Gap Score"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

            With .Columns(MOTIF_COLUMNS.TOTAL_SCORE)
                .DataField = "TOTAL_SCORE"
                .Label = "Total Score"
                .Width = 100
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With


            With .Columns(MOTIF_COLUMNS.RANK)
                .DataField = "RANK"
                .Label = "Rank"
                .Width = 50
                .Locked = True
                .Visible = True
                .AllowAutoSort = True
            End With

        End With

        'Motif-1 Score Grid
        With dgData.Sheets(SHEETS.MOTIF_1_SCORE)

            .DataSource = dtScore1
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(SCORE_COLUMNS.CODE)
                .DataField = "CODE"
                .Label = "Code"
                .Width = 40
                .Visible = True
            End With

            ' Position columns 1 to MaxPosition are bound to the prefix plus the number and headed
            ' by the number alone; for example, column 3 shows the prefix plus 3 under the header
            ' "3".
            For kx = 1 To dtScore1.MaxPosition
                With .Columns(kx)
                    .DataField = sM1_Prefix & CStr(kx)
                    .Label = CStr(kx)
                    .Width = 40
                    .Visible = True
                End With
            Next

        End With

        'Motif-2 Score Grid
        With dgData.Sheets(SHEETS.POST_MOTIF_1_SCORE)

            .DataSource = dtPostMotifScore1
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(SCORE_COLUMNS.CODE)
                .DataField = "CODE"
                .Label = "Code"
                .Width = 40
                .Visible = True
            End With

            For kx = 1 To dtPostMotifScore1.MaxPosition
                With .Columns(kx)
                    ' The prefix comes from the Motif-1 table even on this sheet. Save reads the
                    ' post-motif table with the same names, so the two must agree.
                    .DataField = sM1_Prefix & CStr(kx)
                    .Label = CStr(kx)
                    .Width = 40
                    .Visible = True
                End With
            Next

        End With

        With dgData.Sheets(SHEETS.MOTIF_2_SCORE)

            .DataSource = dtScore2
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(SCORE_COLUMNS.CODE)
                .DataField = "CODE"
                .Label = "Code"
                .Width = 40
                .Visible = True
            End With

            For kx = 1 To dtScore2.MaxPosition
                With .Columns(kx)
                    .DataField = sM1_Prefix & CStr(kx)
                    .Label = CStr(kx)
                    .Width = 40
                    .Visible = True
                End With
            Next

        End With

        With dgData.Sheets(SHEETS.MOTIF_3_SCORE)

            .DataSource = dtScore3
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(SCORE_COLUMNS.CODE)
                .DataField = "CODE"
                .Label = "Code"
                .Width = 40
                .Visible = True
            End With


            For kx = 1 To dtScore3.MaxPosition
                With .Columns(kx)
                    .DataField = sM1_Prefix & CStr(kx)
                    .Label = CStr(kx)
                    .Width = 40
                    .Visible = True
                End With
            Next

        End With

        'Gap Score

        With dgData.Sheets(SHEETS.GAP_SCORE_I)

            ' Each gap sheet has two bound columns, GAP and SCORE, as listed in GAP_SCORE_COLUMNS.
            .DataSource = dtGapScore1
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(GAP_SCORE_COLUMNS.GAP)
                .DataField = "GAP"
                .Label = "Gap"
                .Width = 40
                .Visible = True
            End With

            With .Columns(GAP_SCORE_COLUMNS.SCORE)
                .DataField = "SCORE"
                .Label = "Score"
                .Width = 40
                .Visible = True
            End With

        End With

        With dgData.Sheets(SHEETS.GAP_SCORE_II)

            .DataSource = dtGapScore2
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(GAP_SCORE_COLUMNS.GAP)
                .DataField = "GAP"
                .Label = "Gap"
                .Width = 40
                .Visible = True
            End With

            With .Columns(GAP_SCORE_COLUMNS.SCORE)
                .DataField = "SCORE"
                .Label = "Score"
                .Width = 40
                .Visible = True
            End With

        End With

        With dgData.Sheets(SHEETS.GAP_SCORE_III)

            .DataSource = dtGapScore3
            .ColumnHeaderRowCount = 1

            .AutoCalculation = True

            dgData.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Fixed

            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .RowHeaderVisible = True
            .ColumnCount = CInt(.DataSource.Columns.Count)

            With .Columns(GAP_SCORE_COLUMNS.GAP)
                .DataField = "GAP"
                .Label = "Gap"
                .Width = 40
                .Visible = True
            End With

            With .Columns(GAP_SCORE_COLUMNS.SCORE)
                .DataField = "SCORE"
                .Label = "Score"
                .Width = 40
                .Visible = True
            End With

        End With

    End Sub

#End Region

    ''' <summary>
    ''' ResizeForm
    ''' </summary>
    ''' <remarks>
    ''' Anchors are likely to get screwed up when form is resized on screens
    ''' with resolution different than that in which form was designed. This
    ''' code will take care of that.
    ''' </remarks>
    Private Sub ResizeForm()

        ' Any statement that fails is skipped and the rest still run, so a sizing error never
        ' stops the resize handler.
        On Error Resume Next

        Const iOffset2 As Integer = 2

        ' The grid's left offset serves as the margin throughout. For example, with a Left of 8
        ' and a form Width of 800, Close sits at 800 minus its width minus 16, and the grid
        ' becomes 800 - 24 = 776 wide.
        Dim iMargin As Integer = dgData.Left
        Dim iButtonRowOffset As Integer = 40

        ' The button row sits 40 pixels above the form's bottom edge. Save and New line up to the
        ' left of Close, one margin apart.
        cmdClose.Top = Me.Height - cmdClose.Height - iButtonRowOffset
        cmdClose.Left = Me.Width - cmdClose.Width - (iMargin * iOffset2)

        cmdSave.Top = cmdClose.Top
        cmdSave.Left = cmdClose.Left - cmdSave.Width - iMargin

        cmdNew.Top = cmdClose.Top
        cmdNew.Left = cmdSave.Left - cmdNew.Width - iMargin

        'Find Motif(s)
        cmdFindMotif.Top = cmdClose.Top
        ' Find Motif(s) keeps its Left and only follows the row vertically. The Process Flagged
        ' box sits one margin to its right.
        chkProcessFlagged.Top = cmdFindMotif.Top
        chkProcessFlagged.Left = cmdFindMotif.Left + cmdFindMotif.Width + iMargin

        With dgData
            .Width = Me.Width - iMargin * 3
            ' The grid stretches down to one margin above the button row.
            .Height = cmdClose.Top - .Top - iMargin
        End With

    End Sub

    ''' <summary>
    ''' Imports a sequence file as a new data set inside one transaction. Lines starting with "&gt;"
    ''' name a record, the lines after them form its sequence, and each record is stored with
    ''' InsertMData, split into parts when longer than InspectLen. On success the list is refilled
    ''' and the new set selected; on every path the grid is then blanked.
    ''' </summary>
    Private Sub LoadMotifData(ByVal DataFileName As String)

        Dim TransactionOpen As Boolean
        ' This local hides the form's HeaderID until the commit copies it across.
        Dim HeaderID As Integer
        Dim CurrentSeqID As Long
        Dim MaxIDCount As Integer
        Dim txtBreaks() As String
        Dim Gateway As New MData

        Dim MyMotifDataTable As New MotifData
        Dim MyMotifTable As New Motif
        Dim MyGapScoreTable1 As New GapScore
        Dim MyScoreTable2 As New Motif2Score
        Dim MyGapScoreTable2 As New GapScore
        Dim MyScoreTable3 As New Motif3Score
        Dim MyTopOneMotifTable As New Motif
        Dim MyScoreTable1 As New Motif1Score
        Dim MyPostOneMotifTable As New PostMotif1Score
        Dim MyGapScoreTable3 As New GapScore

        Dim loopID As Integer
        Dim totalLoops As Integer
        Dim startLoop As Integer

        Dim MyLine As String
        Dim MySeq As String = ""
        Dim MyHeader As String = ""
        Dim MySequence As New StringBuilder
        Dim sr As StreamReader

        ' A sequence longer than this many characters is stored as several numbered parts.
        Dim InspectLen As Integer = 7000

        Try

            Gateway.OpenSharedConnection()

            Gateway.BeginTransaction()

            Gateway.DisableMotifDataIdentity()

            ' The Catch rolls back only while TransactionOpen is True, that is, before the commit.
            TransactionOpen = True

            ' The new header takes the value GetMaxMotifDataHeaderID returns as its ID.
            ' CurrentSeqID starts at GetMaxMotifDataID and is raised by one before each record, so
            ' the first record gets that maximum plus 1.
            HeaderID = Gateway.GetMaxMotifDataHeaderID()

            Gateway.InsertMDataHeader(HeaderID, Description)
            CurrentSeqID = Gateway.GetMaxMotifDataID

            'Insert Sequence
            sr = New StreamReader(DataFileName)

            ' Same end-of-file test as the upload handlers: one extra pass reads Nothing and ends
            ' the loop.
            Do While sr.Peek <> -1 Or Not IsNothing(MyLine)

                MyLine = sr.ReadLine

                If Not IsNothing(MyLine) Then

                    MyLine = MyLine.Trim

                    ' Only lines of two or more characters can be headers. Shorter lines fall to
                    ' the outer Else and are appended as sequence, so a lone ">" counts as
                    ' sequence text.
                    If MyLine.Length >= 2 Then

                        If MyLine.Substring(0, 1) = ">" Then

                            ' A header line writes out the record collected so far. MySeq is empty
                            ' only before the first header, so sequence lines that come before it
                            ' are kept and joined to the first record.
                            If MySeq.Length > 0 Then

                                CurrentSeqID += 1

                                ' MaxIDCount only feeds the Trace output after the loop.
                                MaxIDCount = Math.Max(MaxIDCount, MySeq.Length + MySequence.Length)

                                ' " Gene_Symbol=" becomes a line break and the text is split at
                                ' CR. For example, ">P1 Gene_Symbol=ABC" gives the name "P1" and
                                ' the header "ABC"; Trim removes the LF left at the start of the
                                ' second part, and single quotes are doubled. Without the marker
                                ' the header is empty.
                                txtBreaks = MySeq.Replace(" Gene_Symbol=", vbCrLf).Split(New Char() {CChar(vbCr)})

                                MySeq = txtBreaks(0).Replace(">", "").Trim()
                                If txtBreaks.Length > 1 Then
                                    MyHeader = txtBreaks(1).Replace(vbCrLf, "").Trim.Replace("'", "''")
                                Else
                                    MyHeader = ""
                                End If

                                If MySequence.Length > InspectLen Then

                                    If MySequence.Length Mod InspectLen > 0 Then
                                        ' totalLoops is the whole number of InspectLen blocks, and
                                        ' passes run from 0 to totalLoops. For 15000 characters
                                        ' totalLoops is 2, and the three parts cover 0-7000,
                                        ' 6980-14000 and 13980-15000: after the first, each part
                                        ' starts 20 characters early so it overlaps the part
                                        ' before.
                                        totalLoops = CInt((MySequence.Length - (MySequence.Length Mod InspectLen)) / InspectLen)
                                    Else
                                        totalLoops = CInt(MySequence.Length / InspectLen)
                                    End If

                                    loopID = 1
                                    startLoop = 0

                                    For currentLoop As Integer = 0 To totalLoops

                                        ' Part numbers start at 1 and follow the pass index.
                                        loopID = currentLoop + 1


                                        If loopID > 1 Then
                                            startLoop = 20
                                        End If

                                        Gateway.InsertMData(HeaderID, _
                                        CInt(CurrentSeqID), loopID, MySeq, MyHeader, _
                                        MySequence.ToString().Substring(currentLoop * InspectLen - startLoop _
                                        , startLoop + Math.Min(InspectLen, MySequence.Length - (currentLoop * InspectLen))))

                                    Next
                                Else

                                    ' A record of up to InspectLen characters is stored whole as
                                    ' part 1.
                                    Gateway.InsertMData(HeaderID, _
                                    CInt(CurrentSeqID), 1, MySeq, MyHeader, MySequence.ToString())

                                End If

                                ' A fresh builder starts the next record, so no sequence text
                                ' carries over.
                                MySequence = New StringBuilder

                            End If

                            ' The header line itself, ">" included, is held until the next header
                            ' or the end of the file.
                            MySeq = MyLine

                        Else

                            ' Asterisks are removed. Lines over 2000 characters also lose null
                            ' characters and line-break characters.
                            MyLine = MyLine.Replace("*", "")
                            If MyLine.Length > 2000 Then
                                MyLine = MyLine.Replace(vbNullChar, "").Replace(vbCrLf, "").Replace(vbCr, "")
                            End If

                            ' Keeps as many leading characters as the trimmed line has, so "ABC *"
                            ' becomes "ABC " after the asterisk is removed, and then "ABC".
                            MySequence.Append(MyLine.Substring(0, _
                                MyLine.Trim.Length))
                        End If

                    Else

                        ' Lines of fewer than two characters lose any asterisk and are appended
                        ' trimmed.
                        MyLine = MyLine.Replace("*", "")
                        If MyLine.Length > 2000 Then
                            MyLine = MyLine.Replace(vbNullChar, "")
                        End If
                        MySequence.Append(MyLine.Trim)

                    End If

                End If

            Loop

            System.Diagnostics.Trace.WriteLine("")

            System.Diagnostics.Trace.WriteLine("Max String Length = " & CStr(MaxIDCount))
            System.Diagnostics.Trace.WriteLine("")

            ' The last record has no later header to write it out, so it is written here with the
            ' same name split and chunking.
            If MySeq.Length > 0 Then

                CurrentSeqID += 1

                txtBreaks = MySeq.Replace(" Gene_Symbol=", vbCrLf).Split(New Char() {CChar(vbCr)})

                MySeq = txtBreaks(0).Replace(">", "").Trim()
                If txtBreaks.Length > 1 Then
                    MyHeader = txtBreaks(1).Replace(vbCrLf, "").Trim.Replace("'", "''")
                Else
                    MyHeader = ""
                End If


                If MySequence.Length > InspectLen Then

                    If MySequence.Length Mod InspectLen > 0 Then
                        totalLoops = CInt((MySequence.Length - (MySequence.Length Mod InspectLen)) / InspectLen)
                    Else
                        totalLoops = CInt(MySequence.Length / InspectLen)
                    End If

                    loopID = 1
                    startLoop = 0

                    For currentLoop As Integer = 0 To totalLoops

                        loopID = currentLoop + 1


                        If loopID > 1 Then
                            startLoop = 20
                        End If

                        Gateway.InsertMData(HeaderID, _
                        CInt(CurrentSeqID), loopID, MySeq, MyHeader, _
                        MySequence.ToString().Substring(currentLoop * InspectLen - startLoop _
                        , startLoop + Math.Min(InspectLen, MySequence.Length - (currentLoop * InspectLen))))

                    Next
                Else

                    Gateway.InsertMData(HeaderID, _
                    CInt(CurrentSeqID), 1, MySeq, MyHeader, MySequence.ToString())

                End If


                MySequence = New StringBuilder

            End If

            ' Me.HeaderID is set only after the commit, so a failed import leaves the form's
            ' HeaderID at the 0 that cmdNew set.
            Gateway.CommitTransaction()
            TransactionOpen = False
            Gateway.CloseSharedConnection()

            Me.HeaderID = HeaderID

            ' The list is refilled first, so that it holds the new set to select.
            FillMotifDataHeaders()
            ' FindByValue selects the new set in the freshly refilled list.
            Me.cboDataSet.FindByValue(CStr(Me.HeaderID), True)

        Catch ex As Exception

            ' The rollback runs only before the commit. The shared connection is closed on this
            ' path as well as after a successful commit.
            If TransactionOpen Then
                Gateway.RollbackTransaction()
            End If

            Gateway.CloseSharedConnection()

            ShowError(ex, Nothing, Nothing, "")

        Finally

            StatusBar.Text = ""

            If Not sr Is Nothing Then sr.Close()
            sr = Nothing

            Gateway.Dispose()
            Gateway = Nothing

        End Try

        ' This call runs after the Try whether the import worked or not. None of the tables here
        ' is ever filled, so the grid stays blank until the next Refresh.
        Call InitGrid(MyMotifTable, MyTopOneMotifTable, _
           MyMotifDataTable, MyScoreTable1, MyPostOneMotifTable, MyScoreTable2, MyScoreTable3, _
           MyGapScoreTable1, MyGapScoreTable2, MyGapScoreTable3)


    End Sub

    ''' <summary>
    ''' Returns Yes when the caller may go on: there were no changes, the save succeeded, or the
    ''' user chose to discard. It returns No on Cancel or a failed save.
    ''' </summary>
    Private Function Saved() As DialogResult

        If DataChanged Then
            ' Button3, Cancel, is the default, so pressing Enter keeps the form open with the
            ' changes intact.
            Select Case MessageBox.Show("Do you want to Save Changes?", Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)

                Case DialogResult.Yes
                    Return Save()

                Case DialogResult.No
                    ' Choosing No drops the changed flag without touching the database, so no
                    ' further prompt follows.
                    DataChanged = False
                    Return DialogResult.Yes

                Case DialogResult.Cancel
                    Return DialogResult.No

            End Select
        Else
            Return DialogResult.Yes
        End If

    End Function

    ''' <summary>
    ''' Returns the chosen file only when the dialog closes with OK. Otherwise, and after an error,
    ''' the function ends without a Return and gives Nothing, which callers compare equal to "".
    ''' </summary>
    Private Function GetFileName() As String

        Try
            With ofdNew
                ' TempPath ends in Temp\ and creates that folder if it is missing, so the dialog opens
                ' in the application folder.
                .InitialDirectory = TempPath() & "..\"
                .CheckFileExists = True
                .Filter = "Text File (*.txt)|*.txt"
                .Title = "Open file containing Score..."
                If .ShowDialog(Me) = DialogResult.OK Then
                    Return .FileName
                End If
            End With

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        End Try

    End Function

    ''' <summary>
    ''' Reads a tab-delimited file of gap and score pairs into a new GapScore and binds it to the
    ''' given sheet. For example, "5\t0.25" gives GAP "5" and SCORE "0.25"; any fields after the
    ''' second are ignored. A non-blank line with a single field makes w(1) throw, and nothing is
    ''' bound.
    ''' </summary>
    Private Sub UploadGapScore(ByVal SheetIndex As Integer)

        'Upload Gap Score 

        Dim FileName As String
        Dim MyLine As String
        Dim MyScoreTable As New DataTables.GapScore
        Dim w() As String
        Dim dr As DataRow
        Dim sr As StreamReader

        Try

            FileName = GetFileName()

            If FileName = "" Then
                Exit Sub
            End If

            'Load File
            StatusBar.Text = "Loading data. Please wait..."
            sr = New StreamReader(FileName)

            Do While sr.Peek <> -1 Or Not IsNothing(MyLine)

                MyLine = sr.ReadLine()

                If Not IsNothing(MyLine) Then

                    MyLine = MyLine.Trim

                    w = MyLine.Split(CChar(vbTab))

                    If MyLine <> "" Then

                        dr = MyScoreTable.NewRow
                        dr("GAP") = w(0).Trim()
                        dr("SCORE") = w(1).Trim()
                        MyScoreTable.Rows.Add(dr)

                    End If

                End If

            Loop

            sr.Close()

            ' The sheet index picks the target, so one routine serves all three gap sheets. Unlike
            ' the score uploads, it keeps no copy of the table in a field.
            dgData.Sheets(SheetIndex).DataSource = MyScoreTable
            DataChanged = True

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
        Finally
            StatusBar.Text = ""
            If Not sr Is Nothing Then sr.Close()
        End Try

    End Sub

#End Region

End Class

#End Region
