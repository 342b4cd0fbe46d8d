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
    Private ReadOnly m_Ticks As New Dictionary(Of Form, Integer)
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
        Dim Done As New ManualResetEvent(False)
        m_Control.BeginInvoke(New MethodInvoker(Sub()
                                                    m_Answers.Clear()
                                                    Seen.Clear()
                                                    Try
                                                        Body()
                                                        If m_Answers.Count > 0 Then Throw New Exception(m_Answers.Count & " expected dialog(s) did not open")
                                                    Catch ex As Exception
                                                        Failure = ex
                                                    End Try
                                                    Done.Set()
                                                End Sub))
        If Not Done.WaitOne(120000) Then Failure = New TimeoutException("The test did not end")
        If Failure IsNot Nothing AndAlso Seen.Count > 0 Then Failure = New Exception(Failure.Message & " (dialogs seen: " & String.Join(" / ", Seen) & ")", Failure)
        If Failure IsNot Nothing Then ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    ''' <summary>Answers for the next modal dialogs, in the order they open.</summary>
    Public Sub Expect(ByVal ParamArray Answers() As Action(Of Form))
        For Each a As Action(Of Form) In Answers
            m_Answers.Enqueue(a)
        Next
    End Sub

    ''' <summary>
    ''' Clicks and presses keys as a user does (xdotool's commands, under Xvfb), while the message
    ''' loop runs, and gives the program half a second to take them. Returns what xdotool printed:
    ''' the windows a search found, one a line.
    ''' </summary>
    Public Function Press(ByVal Commands As String) As String
        Using Xdotool As Process = Process.Start(New ProcessStartInfo("timeout", "60 xdotool " & Commands) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Output As String = Xdotool.StandardOutput.ReadToEnd()
            Xdotool.WaitForExit()
            Thread.Sleep(500)
            Return Output
        End Using
    End Function

    ''' <summary>Closes the dialog with Result.</summary>
    Public Function Reply(ByVal Result As DialogResult) As Action(Of Form)
        Return Sub(f As Form) f.DialogResult = Result
    End Function

    ''' <summary>Leaves a dialog to close itself.</summary>
    Public ReadOnly Leave As Action(Of Form) = Sub(f As Form)
                                               End Sub

    ''' <summary>
    ''' Answers a file dialog with Path, as typing it and pressing Open or Save does; typed again
    ''' until the dialog closes, since the dialog may still be filling its folder view.
    ''' </summary>
    Public Function ChooseFile(ByVal Path As String) As Action(Of Form)
        Return Sub(f As Form)
                   Dim Tries As Integer = 0
                   Dim Retry As New System.Windows.Forms.Timer With {.Interval = 300}
                   AddHandler Retry.Tick, Sub()
                                              Tries += 1
                                              If f.IsDisposed OrElse Not f.Visible OrElse Tries > 20 Then
                                                  Retry.Dispose()
                                                  Return
                                              End If
                                              For Each List As ListView In Controls(f).OfType(Of ListView)()
                                                  List.SelectedItems.Clear()
                                              Next
                                              Controls(f).OfType(Of System.Windows.Forms.ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Path
                                              Controls(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open" OrElse b.Text.Replace("&", "") = "Save").PerformClick()
                                          End Sub
                   AddHandler f.VisibleChanged, Sub()
                                                    If Not f.Visible Then Tries = 100
                                                End Sub
                   Retry.Start()
               End Sub
    End Function

    ''' <summary>
    ''' Closes the trace log an earlier main window of this test run opened, so the next one can
    ''' write it again as a new start of the program does.
    ''' </summary>
    Public Sub CloseTraceLog()
        Dim Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static
        Dim Listener As TraceListener = CType(GetType(frmMain).GetField("ROSTraceListener", Flags).GetValue(Nothing), TraceListener)
        If Listener Is Nothing Then Return
        Trace.Listeners.Remove(Listener)
        Listener.Close()
    End Sub

    ''' <summary>Answers the login dialog with a user name and password, and OK.</summary>
    Public Function LogInAs(ByVal UserName As String, ByVal Password As String) As Action(Of Form)
        Return Sub(f As Form)
                   CType(Member(f, "txtUserName"), TextBox).Text = UserName
                   CType(Member(f, "txtPassword"), TextBox).Text = Password
                   Click(f, "cmdOK_Click")
               End Sub
    End Function

    Public Function Controls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse Not f.Visible OrElse m_Handled.Contains(f) Then Continue For
            ' A dialog is answered on the third tick it is seen open, once it is fully shown.
            m_Ticks(f) = If(m_Ticks.ContainsKey(f), m_Ticks(f), 0) + 1
            If m_Ticks(f) < 3 Then Continue For
            m_Ticks.Remove(f)
            m_Handled.Add(f)
            ' A dialog form can be shown again (file dialogs are), and is then a new dialog.
            Dim Shown As Form = f
            Dim Hidden As EventHandler = Nothing
            Hidden = Sub()
                         If Shown.Visible Then Return
                         m_Handled.Remove(Shown)
                         RemoveHandler Shown.VisibleChanged, Hidden
                     End Sub
            AddHandler f.VisibleChanged, Hidden
            Seen.Add(f.Text & ": " & MessageText(f))
            ' Answered outside the timer's tick, so that a dialog the answer opens is answered too.
            Dim Reply As Action(Of Form) = If(m_Answers.Count > 0, m_Answers.Dequeue(), Sub(d As Form) d.DialogResult = DialogResult.Cancel)
            Dim Target As Form = f
            m_Control.BeginInvoke(New MethodInvoker(Sub()
                                                        Try
                                                            Reply(Target)
                                                        Catch ex As Exception
                                                            Seen.Add("answer failed: " & ex.ToString())
                                                            Target.DialogResult = DialogResult.Cancel
                                                        End Try
                                                    End Sub))
        Next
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
