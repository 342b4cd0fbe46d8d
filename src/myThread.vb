Imports MotifScore.Globals.ApplicationGlobals


Public Class myThread

    Public workerThread As System.Threading.Thread = Nothing
    Private m_ThreadID As Integer = Nothing
    ''' <summary>
    ''' Each worker keeps its own status and error.
    ''' </summary>
    Private m_ProcessStatus As Constants.ProcessStatus = Constants.ProcessStatus.Suspended
    Private strError As String = ""

    Public Sub New()

        m_ThreadID = Nothing

    End Sub

    Public Sub New(ByVal ThreadID As Integer)

        m_ThreadID = ThreadID

    End Sub

    Public Property ThreadID() As Integer
        Get
            Return m_ThreadID
        End Get
        Set(ByVal Value As Integer)
            m_ThreadID = Value
        End Set
    End Property

    Public ReadOnly Property ProcessingError() As String
        Get
            ProcessingError = strError
        End Get
    End Property
    ''---------------------------------------------------------
    ' Procedure:	StartMotifCalculation
    ' Purpose:     	the function to run in the thread
    ''---------------------------------------------------------
    Public Sub StartMotifCalculation()
        'shared connetion
        Dim myData As New MData

        Try
            ' This is set before the connection opens, so a failure to open also ends as
            ' Failed.
            m_ProcessStatus = Constants.ProcessStatus.Executing

            'Open shared connection to be used
            'to create the motif
            myData.OpenSharedConnection()

            ' HeaderID, UserID and ProcessFlagged come from the application globals. Only
            ' ThreadID is per instance.
            myData.CreateMotif(HeaderID, UserID, ProcessFlagged, ThreadID)

            'Close shared connection
            myData.CloseSharedConnection()

            ShowStatus("Motif has been updated...")

            m_ProcessStatus = Constants.ProcessStatus.Success
        Catch ex As Exception
            m_ProcessStatus = Constants.ProcessStatus.Failed
            strError = ex.Message
            ' Only a failure clears the text, so the success text stays to be seen.
            ShowStatus("")
        Finally
            myData.Dispose()
            myData = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The status bar belongs to the main window's thread, so a worker hands the text to that
    ''' thread rather than setting it from its own.
    ''' </summary>
    Private Shared Sub ShowStatus(ByVal Text As String)
        Dim Bar As Control = StatusBar.Parent
        If Bar Is Nothing OrElse Not Bar.InvokeRequired Then
            StatusBar.Text = Text
        Else
            Bar.BeginInvoke(New MethodInvoker(Sub() StatusBar.Text = Text))
        End If
    End Sub

    ReadOnly Property ProcessStatus() As Constants.ProcessStatus
        Get
            Return m_ProcessStatus
        End Get
    End Property
End Class

Public Class Threads : Implements System.Collections.IEnumerable
    'Declare a Collection object variable.
    Public m_Threads As New ArrayList

    Private Class ThreadEnumerator : Implements System.Collections.IEnumerator
        Private m_Threads As New ArrayList
        Private m_Position As Integer = -1

        Public Sub New(ByVal inThreads As ArrayList)
            ' This is the collection's own list, not a copy, so items added during enumeration
            ' are counted.
            m_Threads = inThreads
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                ' Returns the zero-based index rather than the myThread. Use it to index Items.
                Return m_Position
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            m_Position = m_Position + 1
            ' An empty list gives False on the first call.
            Return (m_Position < m_Threads.Count)
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_Position = -1
        End Sub
    End Class

    Public ReadOnly Property Count()
        Get
            Count = m_Threads.Count
        End Get
    End Property

    Public Sub Add(ByRef myThread As myThread)
        m_Threads.Add(myThread)
    End Sub

    Public ReadOnly Property Items() As ArrayList
        Get
            Return m_Threads
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New ThreadEnumerator(m_Threads)
    End Function

End Class
