' Main MDI window that sets up logging and the status bar, asks the user to log in, then opens the
' MotifScore child window. On load it sends Trace output to a log file, puts the progress bar and
' the debug and trace controls into status bar panels, and publishes the status panels through
' ApplicationGlobals for other code. Window menu items arrange the child windows, and closing the
' window ends the application.
Imports System
Imports System.Diagnostics
Imports System.IO
Imports MotifScore.Globals
Imports MotifScore.Utils

Public Class frmMain

    ''' <summary>
    ''' Holds the most recently opened MotifScore child; each click on its menu item replaces it
    ''' with a new instance.
    ''' </summary>
    Private frmMotifScore As MotifScore.frmMotifScore


#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

#End Region
#Region " Basic Fixed Const for the program       "

	''' <summary>
	''' Status bar panel indexes for the hosted controls; panel 0 holds the status text and panel 2
	''' the running text, so these values must match the status bar's panel order.
	''' </summary>
	Enum SBR_PANELS As Integer
		PROGRESSBAR = 1
		DEBUGMODE = 3
		TRACE_MODE = 4
	End Enum

#End Region
#Region "  Private variables for the program      "
	Dim sbcProgressBar As StatusBarChild
	Dim sbcDebugMode As StatusBarChild
	Dim sbcTraceMode As StatusBarChild
	Dim bolSuppressTraceConfirmation As Boolean
	''' <summary>
	''' Shared so the log writer stays open for the life of the program; Trace.AutoFlush writes each
	''' entry to it at once.
	''' </summary>
	Shared myFile As StreamWriter
	Shared ROSTraceListener As TextWriterTraceListener = Nothing


#End Region

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.Hand ' This changes the look of the cursor.

        Try
            Dim s As String
            ' Set up Trace Listener
            If Not Directory.Exists(LogDirectory) Then Directory.CreateDirectory(LogDirectory)
            ' CreateText overwrites any log left by an earlier run.
            myFile = File.CreateText(LogFile)
            ROSTraceListener = New TextWriterTraceListener(myFile)
			Trace.Listeners.Add(ROSTraceListener)
			Trace.AutoFlush = True
            ' Published before anything can report status, including the login and MotifScore
            ' forms opened below.
            ApplicationGlobals.StatusBar = sbrMain.Panels(0)
            RunningText = sbrMain.Panels(2)
            ' Panel 1 is sized to the progress bar before StatusBarChild places the bar in that
            ' panel.
            sbrMain.Panels(1).Width = ProgressBar1.Width
            ApplicationGlobals.ProgressBar = ProgressBar1

            sbcProgressBar = New StatusBarChild(ProgressBar1, sbrMain, SBR_PANELS.PROGRESSBAR, AlignVertical.Stretch)
            ' The stored settings are converted to whole numbers and then to the control's mode
            ' enums.
            Debug1.DebugMode = CType(CInt(DebugMode), AppDebug.DebugModes)
            sbcDebugMode = New StatusBarChild(Debug1, sbrMain, SBR_PANELS.DEBUGMODE, AlignVertical.Stretch)
            Trace1.TraceMode = CType(CInt(TraceMode), AppTrace.TraceModes)
            sbcTraceMode = New StatusBarChild(Trace1, sbrMain, SBR_PANELS.TRACE_MODE, AlignVertical.Stretch)

            CommonRoutines.LoadUserSettings()

            ' Keeps the original title so the user name is appended to it only once.
            s = Text
            Dim frmLogin As New frmLogin
            Dim Result As DialogResult = frmLogin.ShowDialog(Me)
            ' Cancel closes the application; any other dialog result counts as a successful login.
            If Result = DialogResult.Cancel Then
                Application.Exit()
                Exit Sub
            Else
                Text = s & " ( Logged in as " & UserName & ")"
                ' PerformClick runs mnuMotifScore_Click, whose Finally block clears the status
                ' text, so the message is set again here; the Finally block below clears it once
                ' loading ends.
                mnuMotifScore.PerformClick()
                ApplicationGlobals.StatusBar.Text = "Loading. Please wait..."

            End If

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")

        Finally
            ' The splash screen is disposed whether or not loading succeeded.
            If Splash Is Nothing = False Then Splash.Dispose()
            ' Nothing when the log could not be opened, before the status bar was set.
            If Not ApplicationGlobals.StatusBar Is Nothing Then ApplicationGlobals.StatusBar.Text = ""
        End Try

        Me.Cursor = Cursors.Default
        Exit Sub

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuMotifScore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMotifScore.Click
        Me.Cursor = Cursors.WaitCursor

        Try

            ApplicationGlobals.StatusBar.Text = "Loading. Please wait..."
            ' Lets the status bar repaint before the child form is built, which can take time.
            Application.DoEvents()
            frmMotifScore = New frmMotifScore
            frmMotifScore.MdiParent = Me
            frmMotifScore.Show()

        Catch ex As Exception
            ' Restores the cursor before the error dialog appears.
            Me.Cursor = Cursors.Default
            ShowError(ex, Nothing, Nothing, "")

        Finally
            ' Reset Cursor and visible status bar text
            ApplicationGlobals.StatusBar.Text = ""
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuTileHorizontal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTileHorizontal.Click
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub mnuTileVertical_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTileVertical.Click
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub mnuCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCascade.Click
        LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub mnuArrangeIcons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArrangeIcons.Click
        LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub

    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Application.Exit closes this window again under Mono, so it is called once only, and not
        ' while an MDI child has cancelled the close.
        Static Exiting As Boolean
        ' Also skipped when an earlier handler has already cancelled the close.
        If Exiting Or e.Cancel Then Exit Sub
        Exiting = True
        Application.Exit()
    End Sub

    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim AboutBox As New frmAbout

        Try
            ' Any exception from showing the box is ignored.
            AboutBox.ShowDialog()
            AboutBox.Dispose()

        Catch

        End Try

    End Sub
End Class
