' Stand-in for the SQL Server tools that Install.Bat calls (osql, bcp) and for cmd, the Windows
' command interpreter that runs a .bat file.
Imports Npgsql

''' <summary>
''' Imitates the command-line tools an install script calls. Shell runs a .bat file line by line and
''' hands osql and bcp lines to Osql and Bcp, which read their flags through Flags, find files
''' through Resolve and log in through Open.
''' </summary>
Public Module Tools

    ''' <summary>Command-line flags: -X value, or -X alone for the switches in Switches.</summary>
    Private Function Flags(ByVal Args() As String, ByVal Switches As String, ByRef Positional As List(Of String)) As Dictionary(Of String, String)
        Dim Result As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Positional = New List(Of String)
        Dim i As Integer = 0
        While i < Args.Length
            Dim a As String = Args(i)
            If a.Length = 2 AndAlso a(0) = "-"c Then
                If Switches.Contains(a(1)) OrElse i + 1 >= Args.Length Then
                    Result(a.Substring(1)) = ""
                Else
                    Result(a.Substring(1)) = Args(i + 1)
                    i += 1
                End If
            Else
                Positional.Add(a)
            End If
            i += 1
        End While
        Return Result
    End Function

    ''' <summary>A file in Folder, its name matched in any case and backslashes taken as separators.</summary>
    Public Function Resolve(ByVal Folder As String, ByVal Name As String) As String
        Dim Full As String = Path.Combine(Folder, Name.Replace("\"c, "/"c))
        If File.Exists(Full) Then Return Full
        Dim Dir As String = Path.GetDirectoryName(Full)
        If Directory.Exists(Dir) Then
            For Each Candidate As String In Directory.GetFiles(Dir)
                If String.Equals(Path.GetFileName(Candidate), Path.GetFileName(Full), StringComparison.OrdinalIgnoreCase) Then Return Candidate
            Next
        End If
        Return Full
    End Function

    ''' <summary>The PostgreSQL session for -U/-P (or -E/-T, refused as SQL Server refuses it here).</summary>
    Private Function Open(ByVal Options As Dictionary(Of String, String), ByVal Database As String, ByVal Log As TextWriter) As NpgsqlConnection
        ' -E and -T are always refused, whereas osql and bcp use them for a trusted Windows login.
        If Options.ContainsKey("E") OrElse Options.ContainsKey("T") Then
            Log.WriteLine("Msg 18452, Level 14, State 1:")
            Log.WriteLine("Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.")
            Return Nothing
        End If
        Dim User As String = If(Options.ContainsKey("U"), Options("U"), "")
        Try
            ' Any -S server name is ignored: every login goes to the local PostgreSQL port.
            Return TdsSession.Connect(User, If(Options.ContainsKey("P"), Options("P"), ""), Database)
        Catch ex As PostgresException When ex.SqlState = "3D000"
            Log.WriteLine("Msg 4060, Level 11, State 1:")
            Log.WriteLine("Cannot open database """ & Database & """ requested by the login. The login failed.")
        Catch ex As Exception
            Log.WriteLine("Msg 18456, Level 14, State 1:")
            Log.WriteLine("Login failed for user '" & User & "'.")
        End Try
        Return Nothing
    End Function

    ''' <summary>osql -U -P | -E, -S, -d, -i, -o, -n: runs the input file's batches.</summary>
    Public Function Osql(ByVal Args() As String, ByVal Folder As String) As Integer
        Dim Positional As List(Of String) = Nothing
        Dim Options As Dictionary(Of String, String) = Flags(Args, "EnT", Positional)
        Dim Log As TextWriter = Console.Out
        If Options.ContainsKey("o") Then Log = New StreamWriter(Resolve(Folder, Options("o")), False)
        Dim Failed As Boolean = False
        Try
            Dim Connection As NpgsqlConnection = Open(Options, If(Options.ContainsKey("d"), Options("d"), "master"), Log)
            If Connection Is Nothing Then Return 1
            Using Connection
                Dim Script As String = File.ReadAllText(Resolve(Folder, Options("i")))
                For Each Batch As String In TSql.Batches(Script)
                    Try
                        For Each Statement As String In TSql.Translate(Batch)
                            Using Command As New NpgsqlCommand(Statement, Connection)
                                Dim Count As Integer = Command.ExecuteNonQuery()
                                If Count >= 0 Then Log.WriteLine("(" & Count & " row(s) affected)")
                            End Using
                        Next
                    Catch ex As PostgresException
                        Failed = True
                        Log.WriteLine("Msg 50000, Level 16, State 1, Server MOTIFSQL:")
                        Log.WriteLine(ex.MessageText)
                    End Try
                Next
            End Using
            Log.WriteLine(IIf(Failed, "Finished with errors.", "Finished."))
        Finally
            Log.Flush()
            If Log IsNot Console.Out Then Log.Dispose()
        End Try
        Return IIf(Failed, 1, 0)
    End Function

    ''' <summary>
    ''' bcp DB.dbo.table in FILE -n -e ERRFILE with -U -P | -T: reads SQL Server's native format
    ''' for the table's columns and inserts the rows; rows that can't be inserted go to ERRFILE.
    ''' </summary>
    Public Function Bcp(ByVal Args() As String, ByVal Folder As String) As Integer
        Dim Positional As List(Of String) = Nothing
        Dim Options As Dictionary(Of String, String) = Flags(Args, "nTE", Positional)
        Dim Parts() As String = Positional(0).Split("."c)
        ' The table is picked by the last dotted part of its name alone, whereas bcp also uses the
        ' schema.
        Dim Table As String = Parts(Parts.Length - 1).ToLowerInvariant()
        Dim Connection As NpgsqlConnection = Open(Options, Parts(0), Console.Out)
        If Connection Is Nothing Then Return 1
        Dim Errors As TextWriter = TextWriter.Null
        If Options.ContainsKey("e") Then Errors = New StreamWriter(Resolve(Folder, Options("e")), False)
        Dim Copied As Integer = 0
        Try
            Using Connection
                Dim Names As New List(Of String)
                Dim Types As New List(Of String)
                Dim Nullable As New List(Of Boolean)
                Using Command As New NpgsqlCommand("SELECT column_name, data_type, is_nullable FROM information_schema.columns WHERE table_name = @t ORDER BY ordinal_position", Connection)
                    Command.Parameters.AddWithValue("t", Table)
                    Using Reader As NpgsqlDataReader = Command.ExecuteReader()
                        While Reader.Read()
                            Names.Add(Reader.GetString(0))
                            Types.Add(Reader.GetString(1))
                            Nullable.Add(Reader.GetString(2) = "YES")
                        End While
                    End Using
                End Using
                Dim Marks As New List(Of String)
                For i As Integer = 0 To Names.Count - 1
                    Marks.Add("@p" & i)
                Next
                Dim Insert As String = "INSERT INTO " & Table & " (" & String.Join(", ", Names) & ") VALUES (" & String.Join(", ", Marks) & ")"
                Using Input As New BinaryReader(File.OpenRead(Resolve(Folder, Positional(2))))
                    Dim Row As Integer = 0
                    While Input.BaseStream.Position < Input.BaseStream.Length
                        Row += 1
                        Using Command As New NpgsqlCommand(Insert, Connection)
                            For i As Integer = 0 To Names.Count - 1
                                Command.Parameters.AddWithValue("p" & i, NativeValue(Input, Types(i), Nullable(i)))
                            Next
                            Try
                                Command.ExecuteNonQuery()
                                Copied += 1
                            Catch ex As PostgresException
                                Errors.WriteLine("Row " & Row & ": " & ex.MessageText)
                            End Try
                        End Using
                    End While
                End Using
            End Using
        Finally
            Errors.Dispose()
        End Try
        Console.WriteLine(Copied & " rows copied.")
        Return 0
    End Function

    ''' <summary>
    ''' One value in bcp's native format: fixed-size numbers little-endian (a one-byte length first
    ''' where the column allows NULL, 255 for NULL), strings with a two-byte length (65535 for NULL).
    ''' </summary>
    Private Function NativeValue(ByVal Input As BinaryReader, ByVal Type As String, ByVal Nullable As Boolean) As Object
        Select Case Type
            Case "integer", "bigint", "smallint", "double precision", "real"
                If Nullable AndAlso Input.ReadByte() = 255 Then Return DBNull.Value
                Select Case Type
                    Case "integer" : Return Input.ReadInt32()
                    Case "bigint" : Return Input.ReadInt64()
                    Case "smallint" : Return Input.ReadInt16()
                    Case "real" : Return Input.ReadSingle()
                    Case Else : Return Input.ReadDouble()
                End Select
            Case Else
                Dim Length As Integer = Input.ReadUInt16()
                If Length = 65535 Then Return DBNull.Value
                Return Encoding.GetEncoding(1252).GetString(Input.ReadBytes(Length))
        End Select
    End Function

    ''' <summary>
    ''' cmd /c FILE.bat: runs the batch file's lines as cmd would, in the current folder: osql,
    ''' bcp, del and Exit. Anything else is refused.
    ''' </summary>
    Public Function Shell(ByVal Args() As String) As Integer
        If Args.Length <> 2 OrElse Not Args(0).Equals("/c", StringComparison.OrdinalIgnoreCase) OrElse Not Args(1).EndsWith(".bat", StringComparison.OrdinalIgnoreCase) Then
            Console.Error.WriteLine("cmd stand-in: only cmd /c FILE.bat can be run here.")
            Return 4
        End If
        Dim Folder As String = Environment.CurrentDirectory
        For Each Line As String In File.ReadAllLines(Resolve(Folder, Args(1)))
            Dim Words As List(Of String) = SplitCommand(Line)
            If Words.Count = 0 Then Continue For
            Dim Rest() As String = Words.Skip(1).ToArray()
            ' Only these four commands run, whereas cmd would run any other command or program
            ' instead of reporting it.
            Select Case Words(0).ToLowerInvariant()
                Case "osql" : Osql(Rest, Folder)
                Case "bcp" : Bcp(Rest, Folder)
                Case "del" : File.Delete(Resolve(Folder, Rest(0)))
                Case "exit" : Exit For
                Case Else
                    Console.Error.WriteLine("'" & Words(0) & "' is not recognized as a command here.")
            End Select
        Next
        Return 0
    End Function

    ''' <summary>Words of a command line; double quotes group words and are dropped.</summary>
    Private Function SplitCommand(ByVal Line As String) As List(Of String)
        Dim Words As New List(Of String)
        Dim Current As New StringBuilder
        Dim Quoted As Boolean = False
        Dim Started As Boolean = False
        For Each c As Char In Line
            If c = """"c Then
                Quoted = Not Quoted
                Started = True
            ElseIf Char.IsWhiteSpace(c) AndAlso Not Quoted Then
                If Started Then Words.Add(Current.ToString())
                Current.Clear()
                Started = False
            Else
                Current.Append(c)
                Started = True
            End If
        Next
        If Started Then Words.Add(Current.ToString())
        Return Words
    End Function

End Module
