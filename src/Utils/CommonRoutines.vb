' Shared helpers for reporting errors, reading database values and exporting grids. They work
' against state in ApplicationGlobals: the assembly version stamped on each log entry, the main
' form that owns error dialogs and the wait cursor, and the status bar text. The LogError
' overloads and ShowError write to the Windows Application event log, registering the source first
' if it is missing, and fall back to a message box if any logging step throws; ShowError also
' displays the error. The CheckNullReturn functions turn DBNull and non-numeric values into
' defaults, and ExportToExcel saves a FarPoint Spread grid as an .xls file.
Imports MotifScore.Globals

Namespace Utils
Module CommonRoutines
    ''' <summary>
    ''' Writes the message under a first line holding the application version, at Information level
    ''' unless another type is given. If registering the source or writing the entry throws, the
    ''' message is shown in a message box instead so it is not lost.
    ''' </summary>
    Public Sub LogError(ByVal Message As String, Optional ByVal evtType As EventLogEntryType = EventLogEntryType.Information)
        Dim objEventLog As New EventLog()

        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists("Application", ".") Then
                EventLog.CreateEventSource("Application", "Application")
            End If

            objEventLog.Source = "Application"
            objEventLog.Log = "Application"

            objEventLog.WriteEntry("Ver : " & ApplicationGlobals.AssemblyInfo.Version & vbCrLf & Message, evtType)
        Catch excError As Exception
            MessageBox.Show(Message, "Fatal Exception ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the exception message, stack trace and strExtra in one entry, then the direct inner
    ''' exception as a second Error entry; deeper inner exceptions are not written.
    ''' </summary>
    Public Sub LogError(ByRef Ex As Exception, _
                        Optional ByVal evtType As EventLogEntryType = EventLogEntryType.Error, _
                        Optional ByVal strExtra As String = "")
        Dim objEventLog As New EventLog()

        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists("Application", ".") Then
                EventLog.CreateEventSource("Application", "Application")
            End If

            objEventLog.Source = "Application"
            objEventLog.Log = "Application"

            objEventLog.WriteEntry("Ver : " & ApplicationGlobals.AssemblyInfo.Version & vbCrLf & Ex.Message & vbCrLf & Ex.StackTrace & vbCrLf & strExtra, evtType)
            If Not Ex.InnerException Is Nothing Then
                objEventLog.WriteEntry(Ex.InnerException.Message & vbCrLf & Ex.InnerException.StackTrace, EventLogEntryType.Error)
            End If
        Catch excError As Exception
            MessageBox.Show(Ex.Message, "Fatal Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the exception as LogError does but always at Error level, then shows it in one place.
    ''' That place is the given label if there is one, otherwise a message box when there is no main
    ''' form or it is hidden, otherwise a modal frmErrorMessage owned by the main form.
    ''' </summary>
    Public Sub ShowError(ByRef Ex As Exception, _
                    Optional ByRef lblMsg As Label = Nothing, _
                    Optional ByRef txtError As TextBox = Nothing, _
                    Optional ByVal strExtra As String = "")
        Dim objEventLog As New EventLog()
        ' Created before the Try so that the Finally can dispose it on every path, including the
        ' paths that never show it.
        Dim objErrMsg As New frmErrorMessage()

        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists("Application", ".") Then
                EventLog.CreateEventSource("Application", "Application")
            End If

            objEventLog.Source = "Application"
            objEventLog.Log = "Application"

            objEventLog.WriteEntry("Ver : " & ApplicationGlobals.AssemblyInfo.Version & Ex.Message & vbCrLf & Ex.StackTrace & vbCrLf _
                                    & strExtra, EventLogEntryType.Error)
            If Not Ex.InnerException Is Nothing Then
                objEventLog.WriteEntry(Ex.InnerException.Message & vbCrLf & Ex.InnerException.StackTrace, EventLogEntryType.Error)
            End If

            If lblMsg Is Nothing Then
                If ApplicationGlobals.Main Is Nothing Then
                    MessageBox.Show(Ex.Message, "Fatal Exception - Ver : " & ApplicationGlobals.AssemblyInfo.Version, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    If Not ApplicationGlobals.Main.Visible Then
                        MessageBox.Show(Ex.Message, "Fatal Exception - Ver : " & ApplicationGlobals.AssemblyInfo.Version, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        objErrMsg.Exception = Ex
                        objErrMsg.ShowDialog(ApplicationGlobals.Main)
                    End If
                End If
            Else
                ' The label shows only the message text, without the version.
                lblMsg.Text = Ex.Message
                lblMsg.Visible = True
            End If

        Catch excError As Exception
            ' A failure while logging skips the display step above, so even a given label is not
            ' filled; only this box appears.
            MessageBox.Show(Ex.Message, "Fatal Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            objErrMsg.Dispose()
            objErrMsg = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' DBNull and non-numeric values become 0. Numeric values go through CInt, which rounds halves
    ''' to even (2.5 gives 2, 3.5 gives 4) and throws OverflowException outside the Integer range.
    ''' </summary>
    Public Function CheckNullReturnInteger(ByVal Obj As Object) As Integer
        If Obj Is DBNull.Value Then
            Return 0
        Else
            If IsNumeric(Obj) Then
                Return CInt(Obj)
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Same rules as CheckNullReturnInteger, with the Long range.
    ''' </summary>
    Public Function CheckNullReturnLong(ByVal Obj As Object) As Long
        If Obj Is DBNull.Value Then
            Return 0
        Else
            If IsNumeric(Obj) Then
                Return CLng(Obj)
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Same rules as CheckNullReturnInteger, converted with CDbl, so fractions are kept.
    ''' </summary>
    Public Function CheckNullReturnDouble(ByVal Obj As Object) As Double
        If Obj Is DBNull.Value Then
            Return 0
        Else
            If IsNumeric(Obj) Then
                Return CDbl(Obj)
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Only DBNull maps to an empty string; anything else goes through CStr, which throws for a
    ''' type that has no string conversion.
    ''' </summary>
    Public Function CheckNullReturnString(ByVal Obj As Object) As String
        If Obj Is DBNull.Value Then
            Return ""
        Else
            Return CStr(Obj)
        End If
    End Function
    Public Sub LoadUserSettings()
        ApplicationGlobals.Settings = New Settings()
    End Sub

    ''' <summary>
    ''' Replaces each of the nine characters Windows forbids in file names with a dot, so Q1/Q2:
    ''' Sales? becomes Q1.Q2. Sales.; FName must not be Nothing.
    ''' </summary>
    Public Function GetValidFileName(ByVal FName As String) As String
        Return FName.Replace("/", ".").Replace("\", ".").Replace(":", ".").Replace("*", ".").Replace("?", ".").Replace("""", ".").Replace("<", ".").Replace(">", ".").Replace("|", ".")
    End Function

    ''' <summary>
    ''' Without FullFileName, asks for a path in sfdExport, prefilled with the cleaned name plus
    ''' .xls, then unprotects the active sheet and saves with custom column headers only, reporting
    ''' a False result from SaveExcel. With FullFileName it saves straight to that path, leaving the
    ''' sheet's protection as it is and not checking the result. Cancelling the dialog saves
    ''' nothing, and Finally resets the cursor and status text on every path.
    ''' </summary>
    Public Sub ExportToExcel(ByVal FileName As String, ByVal dgData As FarPoint.Win.Spread.FpSpread, _
                             ByVal sfdExport As SaveFileDialog, Optional ByVal FullFileName As String = "")
        Dim strFileName As String
        Try
            If FullFileName = "" Then
                strFileName = FileName & ".xls"
                With sfdExport
                    .CheckFileExists = False
                    .AddExtension = True
                    .CheckPathExists = True
                    .OverwritePrompt = True
                    .Title = "Export to..."
                    .Filter = "Excel (*.xls)|*.xls"
                    .FileName = GetValidFileName(strFileName)
                    If .ShowDialog = DialogResult.OK Then
                        ApplicationGlobals.Main.Cursor = Cursors.WaitCursor
                        ApplicationGlobals.StatusBar.Text = "Saving File. Please wait..."
                        ' Protection is switched off before saving and is not restored here.
                        dgData.ActiveSheet.Protect = False
                        If Not dgData.SaveExcel(.FileName, FarPoint.Win.Spread.Model.IncludeHeaders.ColumnHeadersCustomOnly) Then
                            ApplicationGlobals.Main.Cursor = Cursors.Default
                            MessageBox.Show("Exporting to Excel Failed", Application.ProductName, MessageBoxButtons.OK)
                        End If
                    End If
                End With
            Else
                ApplicationGlobals.StatusBar.Text = "Saving File. Please wait..."
                dgData.SaveExcel(FullFileName, FarPoint.Win.Spread.Model.IncludeHeaders.ColumnHeadersCustomOnly)
                ApplicationGlobals.StatusBar.Text = ""
            End If
            ApplicationGlobals.Main.Cursor = Cursors.Default
        Catch excError As Exception
            ApplicationGlobals.Main.Cursor = Cursors.Default
            ApplicationGlobals.StatusBar.Text = ""
            ' No label is passed, so the error appears in a message box or the error form.
            ShowError(excError)
        Finally
            ApplicationGlobals.Main.Cursor = Cursors.Default
            ApplicationGlobals.StatusBar.Text = ""
        End Try
    End Sub
End Module
End Namespace
