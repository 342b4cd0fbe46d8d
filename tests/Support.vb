Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports MotifScore.Globals

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs test bodies on one Windows Forms thread, and answers the modal dialogs they open in
''' turn: each answer gets the dialog's form, the texts shown are kept in Seen.
''' </summary>
Public Module Ui
    Private m_Control As Control
    Private ReadOnly m_Ready As New ManualResetEvent(False)
    Private ReadOnly m_Answers As New Queue(Of Action(Of Form))
    Private ReadOnly m_Handled As New List(Of Form)
    Public ReadOnly Seen As New List(Of String)

    Public Sub Run(ByVal Body As Action)
        If m_Control Is Nothing Then
            Dim t As New Thread(Sub()
                                    m_Control = New Control
                                    m_Control.CreateControl()
                                    Dim h As IntPtr = m_Control.Handle
                                    Dim Timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                    AddHandler Timer.Tick, AddressOf Answer
                                    Timer.Start()
                                    m_Ready.Set()
                                    Application.Run()
                                End Sub)
            t.IsBackground = True
            t.Start()
            m_Ready.WaitOne()
        End If
        Dim Failure As Exception = Nothing
        m_Control.Invoke(New MethodInvoker(Sub()
                                               m_Answers.Clear()
                                               Seen.Clear()
                                               Try
                                                   Body()
                                                   If m_Answers.Count > 0 Then Throw New Exception(m_Answers.Count & " expected dialog(s) did not open; seen: " & String.Join(" / ", Seen))
                                               Catch ex As Exception
                                                   Failure = ex
                                               End Try
                                           End Sub))
        If Failure IsNot Nothing Then ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    ''' <summary>Answers for the next modal dialogs, in the order they open.</summary>
    Public Sub Expect(ByVal ParamArray Answers() As Action(Of Form))
        For Each a As Action(Of Form) In Answers
            m_Answers.Enqueue(a)
        Next
    End Sub

    ''' <summary>Closes the dialog with Result.</summary>
    Public Function Reply(ByVal Result As DialogResult) As Action(Of Form)
        Return Sub(f As Form) f.DialogResult = Result
    End Function

    ''' <summary>Runs Body on the dialog (its controls are filled in), then lets it go on.</summary>
    Public Function Handle(ByVal Body As Action(Of Form)) As Action(Of Form)
        Return Body
    End Function

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse Not f.Visible OrElse m_Handled.Contains(f) Then Continue For
            m_Handled.Add(f)
            Seen.Add(f.Text & ": " & MessageText(f))
            If m_Answers.Count > 0 Then
                m_Answers.Dequeue()(f)
            Else
                f.DialogResult = DialogResult.Cancel
            End If
        Next
        m_Handled.RemoveAll(Function(f) f.IsDisposed OrElse Not f.Visible)
    End Sub

    ''' <summary>A message box's text (Mono draws it from a private field).</summary>
    Public Function MessageText(ByVal f As Form) As String
        Dim Field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If Field Is Nothing Then Return ""
        Return CStr(Field.GetValue(f))
    End Function

    ''' <summary>The text of the last dialog seen.</summary>
    Public ReadOnly Property LastSeen() As String
        Get
            Return If(Seen.Count = 0, "", Seen(Seen.Count - 1))
        End Get
    End Property

    ''' <summary>Lets the message loop run for a while (pending paints, timers, layout).</summary>
    Public Sub Pump(Optional ByVal Milliseconds As Integer = 200)
        Dim Until As DateTime = DateTime.Now.AddMilliseconds(Milliseconds)
        While DateTime.Now < Until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>A private member of the program's forms: a field's value, or a method's result.</summary>
    Public Function Member(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
        Dim t As Type = Target.GetType()
        While t IsNot Nothing
            Dim Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly
            Dim m As MethodInfo = t.GetMethods(Flags).FirstOrDefault(Function(x) x.Name = Name AndAlso x.GetParameters().Length = Args.Length)
            If m IsNot Nothing Then
                Try
                    Return m.Invoke(Target, Args)
                Catch ex As TargetInvocationException
                    ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                End Try
            End If
            Dim f As FieldInfo = t.GetField(Name, Flags)
            If f IsNot Nothing Then Return f.GetValue(Target)
            Dim p As PropertyInfo = t.GetProperty(Name, Flags)
            If p IsNot Nothing Then Return p.GetValue(Target, Nothing)
            t = t.BaseType
        End While
        Throw New MissingMemberException(Target.GetType().Name, Name)
    End Function

    ''' <summary>Calls a click handler as a click on its button does.</summary>
    Public Sub Click(ByVal Target As Object, ByVal Handler As String)
        Member(Target, Handler, Nothing, EventArgs.Empty)
    End Sub
End Module

''' <summary>
''' A throwaway database MOTIFTEST on the SQL Server stand-in, made once per run from
''' src/MotifObj.sql, and the key file that points the program at it.
''' </summary>
Public Module Db
    Public ReadOnly Password As String = If(Environment.GetEnvironmentVariable("MOTIF_SA_PASSWORD"), "Motif#2026")
    Public ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("MOTIF_SQL_PORT"), "1433")
    Public Const Name As String = "MOTIFTEST"
    Private m_Made As Boolean

    Public Function ConnectionString(Optional ByVal Database As String = Name) As String
        Return "User ID=sa;PASSWORD=" & Password & ";Initial Catalog=" & Database & ";Data Source=" & Server & ";"
    End Function

    ''' <summary>Makes the database (once), empties its tables and writes the key file.</summary>
    Public Sub Fresh()
        If Not m_Made Then
            Exec("DROP DATABASE IF EXISTS " & Name, "master")
            Exec("CREATE DATABASE [" & Name & "]", "master")
            Dim Osql As Process = Process.Start(New ProcessStartInfo("osql", "-U sa -P """ & Password & """ -d " & Name & " -i MotifObj.sql -o motifobj.log") With {.UseShellExecute = False})
            Osql.WaitForExit()
            Assert.Equal(0, Osql.ExitCode)
            m_Made = True
        End If
        Exec("TRUNCATE users, motif_data_header, motif_data, motif_1_score, post_1_score, motif_2_score, motif_3_score, gapscoring_1, gapscoring_2, gapscoring_3, motif, motif_thread RESTART IDENTITY")
        File.WriteAllText(ApplicationGlobals.KeyFile, ConnectionString())
        ApplicationGlobals.Settings = New MotifScore.Settings
        ApplicationGlobals.StatusBar = New StatusBarPanel
        ApplicationGlobals.UserID = 0
    End Sub

    Public Function Exec(ByVal Sql As String, Optional ByVal Database As String = Name) As Integer
        Using c As New SqlConnection(ConnectionString(Database))
            c.Open()
            Return New SqlCommand(Sql, c).ExecuteNonQuery()
        End Using
    End Function

    Public Function Table(ByVal Sql As String) As DataTable
        Using c As New SqlConnection(ConnectionString())
            Dim dt As New DataTable
            Call New SqlDataAdapter(Sql, c).Fill(dt)
            Return dt
        End Using
    End Function

    Public Function Scalar(ByVal Sql As String) As Object
        Return Table(Sql).Rows(0)(0)
    End Function

    ''' <summary>A user, logged in as the program's login does: its ID goes to the globals.</summary>
    Public Function LogIn(ByVal UserName As String, ByVal Pwd As String) As Integer
        Dim Gateway As New MotifScore.MData
        Gateway.CreateUser(UserName, Pwd)
        Gateway.VerifyUser(UserName, ApplicationGlobals.UserID, Pwd)
        Gateway.Dispose()
        ApplicationGlobals.UserName = UserName
        Return ApplicationGlobals.UserID
    End Function
End Module
