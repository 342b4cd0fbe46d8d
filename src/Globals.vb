Imports System.IO

Namespace Globals
    ''' <summary>
    ''' The program's shared state and its start. Main is the main form; Sub Main starts the program.
    ''' </summary>
    Public Module ApplicationGlobals
        Public AssemblyInfo As New AssemblyInfo.ClsAssInfo
        Public Settings As Settings
        Public ShowErrorDetails As Enums.ErrorMode = Enums.ErrorMode.ErrorOnly
        Public StatusBar As StatusBarPanel
        Public ProgressBar As ProgressBar
        Public RunningText As StatusBarPanel
        Public HeaderID As Integer
        Public UserID As Integer
        Public UserName As String = ""
        Public ProcessFlagged As Boolean
        ''' <summary>0 off, 1 on.</summary>
        Public DebugMode As Integer = 0
        ''' <summary>0 off, 1 on.</summary>
        Public TraceMode As Integer = 0
        Public Splash As Form
        Private m_Main As frmMain

        Public ReadOnly Property KeyFile() As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MotifScore.key")
            End Get
        End Property

        ''' <summary>The connection string in KeyFile; empty while there is none.</summary>
        Public ReadOnly Property ConnectionString() As String
            Get
                If Not File.Exists(KeyFile) Then Return ""
                Return File.ReadAllText(KeyFile).Trim()
            End Get
        End Property

        Public ReadOnly Property LogDirectory() As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")
            End Get
        End Property

        Public ReadOnly Property LogFile() As String
            Get
                Return Path.Combine(LogDirectory, "MotifScore.log")
            End Get
        End Property

        Public Function Main() As frmMain
            Return m_Main
        End Function

        Public Sub Main(ByVal Args() As String)
            Application.EnableVisualStyles()
            Splash = New frmSplash
            Splash.Show()
            Application.DoEvents()
            m_Main = New frmMain
            Try
                Application.Run(m_Main)
            Catch ex As ObjectDisposedException When m_Main.IsDisposed
                ' Cancel at the login ends the program while the main window is still loading;
                ' Mono's message loop then finds that window already disposed.
            End Try
        End Sub
    End Module
End Namespace
