Imports MotifScore.Globals

''' <summary>
''' Find Motif(s): deals the data set's rows to worker threads, runs one myThread per worker and
''' shows the progress until every worker has ended. Yes when all went well, No otherwise.
''' </summary>
Public Class frmProcess
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The same number is passed to ALLOCATE_MOTIF_PER_THREAD to split the rows and used as the
    ''' highest worker ID, so the IDs run from 1 to 4.
    ''' </summary>
    Private Const MAX_THREADS As Integer = 4

    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents tmrProgress As System.Windows.Forms.Timer

    ''' <summary>
    ''' The started workers, kept for tmrProgress_Tick to poll.
    ''' </summary>
    Private ReadOnly m_Threads As New Threads
    ''' <summary>
    ''' The total row count, read once in frmProcess_Shown; with 250 rows and 100 done, ShowProgress
    ''' writes "... (100 of 250 rows)".
    ''' </summary>
    Private m_DataCount As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub frmProcess_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim Gateway As New MData
        Try
            ' With zero rows the form ends with No before anything is allocated or started, and
            ' the timer never runs.
            m_DataCount = Gateway.GetDataRowCount(ApplicationGlobals.HeaderID, ApplicationGlobals.ProcessFlagged)
            If m_DataCount = 0 Then
                MessageBox.Show("There are no rows to process.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.DialogResult = DialogResult.No
                Exit Sub
            End If

            ' The rows are dealt out before any worker starts; each worker then gets one ThreadID
            ' from 1 to MAX_THREADS.
            Gateway.ALLOCATE_MOTIF_PER_THREAD(ApplicationGlobals.HeaderID, ApplicationGlobals.ProcessFlagged, ApplicationGlobals.UserID, MAX_THREADS)

            For ThreadID As Integer = 1 To MAX_THREADS
                Dim Worker As New myThread(ThreadID)
                ' workerThread is set before Add and Start, because tmrProgress_Tick reads IsAlive
                ' on it for every listed worker.
                Worker.workerThread = New System.Threading.Thread(AddressOf Worker.StartMotifCalculation)
                m_Threads.Add(Worker)
                Worker.workerThread.Start()
            Next
            tmrProgress.Start()
        Catch ex As Exception
            Utils.CommonRoutines.ShowError(ex, Nothing, Nothing, "")
            Me.DialogResult = DialogResult.No
        Finally
            Gateway.Dispose()
        End Try
    End Sub

    Private Sub tmrProgress_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrProgress.Tick
        Dim Running As Boolean = False
        Dim Failed As myThread = Nothing

        ' Each value enumerated from m_Threads is used as a key into its Items to fetch the
        ' worker.
        For Each i As Integer In m_Threads
            Dim Worker As myThread = CType(m_Threads.Items(i), myThread)
            If Worker.workerThread.IsAlive Then Running = True
            ' If several workers failed, only the last one found is kept, and its error is the one
            ' shown.
            If Worker.ProcessStatus = Constants.ProcessStatus.Failed Then Failed = Worker
        Next

        ShowProgress()

        ' The form stays open while any worker is alive; the result is chosen only after all have
        ' ended and one final progress update has run.
        If Running Then Exit Sub
        tmrProgress.Stop()
        If Failed IsNot Nothing Then
            MessageBox.Show(Failed.ProcessingError, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = DialogResult.No
        Else
            Me.DialogResult = DialogResult.Yes
        End If
    End Sub

    Private Sub ShowProgress()
        Dim Gateway As New MData
        Dim Completed As Integer
        Try
            ' The percentage comes from the database, not from the threads; the bar takes 0 to
            ' 100, so it is capped, and CInt rounds 99.6 to 100 while the label keeps 99.6.
            Dim Percentage As Double = Gateway.GetProgressPercentage(ApplicationGlobals.HeaderID, ApplicationGlobals.UserID, m_DataCount, Completed)
            Dim Value As Integer = CInt(Math.Min(100, Percentage))
            pbProgress.Value = Value
            lblProgress.Text = Percentage & "% (" & Completed & " of " & m_DataCount & " rows)"
            ' The main window's status bar progress and text mirror this dialog when those globals
            ' have been set.
            If ApplicationGlobals.ProgressBar IsNot Nothing Then
                ApplicationGlobals.ProgressBar.Maximum = 100
                ApplicationGlobals.ProgressBar.Value = Value
            End If
            If ApplicationGlobals.RunningText IsNot Nothing Then ApplicationGlobals.RunningText.Text = lblProgress.Text
        Finally
            ' A fresh gateway is opened and disposed on each timer tick, once every 1000 ms.
            Gateway.Dispose()
        End Try
    End Sub

    Private Sub InitializeComponent()
        Me.pbProgress = New System.Windows.Forms.ProgressBar
        Me.lblProgress = New System.Windows.Forms.Label
        Me.tmrProgress = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        Me.pbProgress.Location = New System.Drawing.Point(12, 12)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(336, 23)
        Me.lblProgress.Location = New System.Drawing.Point(12, 44)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(336, 20)
        Me.lblProgress.Text = "Finding Motif(s)..."
        Me.tmrProgress.Interval = 1000
        Me.ClientSize = New System.Drawing.Size(360, 76)
        Me.ControlBox = False
        Me.Controls.Add(Me.pbProgress)
        Me.Controls.Add(Me.lblProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmProcess"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find Motif(s)"
        Me.ResumeLayout(False)
    End Sub
End Class
