' Stand-in for SQL Server: one client connection speaking TDS 7.4 (pre-login without encryption,
' SQL login, SQL batches, RPC calls of stored procedures, transaction manager requests), with
' every statement handed to its own PostgreSQL session.
Imports System.Net.Sockets
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' Serves one TDS client connection. Run reads each client message and builds the whole reply in
''' m_Out through the token writers. Send then splits that reply into packets. Any exception becomes
''' an error token and a DONE with the error bit. A failed login is answered and then ends the
''' connection. A successful login opens the PostgreSQL session through Connect, and batches, RPC
''' calls and transaction requests all run on that session.
''' </summary>
Public Class TdsSession
    Private Const PACKET_SIZE As Integer = 4096
    ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(1252)

    Private ReadOnly m_Client As TcpClient
    Private ReadOnly m_Stream As NetworkStream
    Private m_Pg As NpgsqlConnection
    Private m_Transaction As NpgsqlTransaction
    Private m_TransactionID As Long
    Private m_Database As String = ""
    Private m_Out As MemoryStream

    Public Sub New(ByVal Client As TcpClient)
        m_Client = Client
        m_Stream = Client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Dim Type As Byte
            Dim Payload() As Byte = Nothing
            While ReadMessage(Type, Payload)
                m_Out = New MemoryStream
                Try
                    Select Case Type
                        Case &H12 : PreLogin()
                        Case &H10
                            If Not Login(Payload) Then
                                Send()
                                Exit While
                            End If
                        Case &H1 : Batch(Payload)
                        Case &H3 : Rpc(Payload)
                        Case &HE : TransactionManager(Payload)
                        Case &H6 : Done(&H20, 0, 0)
                    End Select
                Catch ex As Exception
                    m_Out = New MemoryStream
                    ErrorToken(ex)
                    Done(&H2, 0, 0)
                End Try
                Send()
            End While
        Catch ex As IOException
        Finally
            If m_Pg IsNot Nothing Then m_Pg.Dispose()
            m_Client.Close()
        End Try
    End Sub

#Region " Packets "

    Private Function ReadMessage(ByRef Type As Byte, ByRef Payload() As Byte) As Boolean
        Dim Message As New MemoryStream
        Dim Header(7) As Byte
        Do
            If Not ReadExactly(Header, 8) Then Return False
            Type = Header(0)
            Dim Length As Integer = Header(2) * 256 + Header(3)
            Dim Body(Length - 9) As Byte
            If Not ReadExactly(Body, Length - 8) Then Return False
            Message.Write(Body, 0, Body.Length)
            If (Header(1) And 1) = 1 Then Exit Do
        Loop
        Payload = Message.ToArray()
        Return True
    End Function

    Private Function ReadExactly(ByVal Buffer() As Byte, ByVal Count As Integer) As Boolean
        Dim Read As Integer = 0
        While Read < Count
            Dim n As Integer = m_Stream.Read(Buffer, Read, Count - Read)
            If n <= 0 Then Return False
            Read += n
        End While
        Return True
    End Function

    Private Sub Send()
        Dim Data() As Byte = m_Out.ToArray()
        Dim Offset As Integer = 0
        Dim PacketID As Byte = 1
        Do
            Dim Size As Integer = Math.Min(PACKET_SIZE - 8, Data.Length - Offset)
            Dim Last As Boolean = Offset + Size >= Data.Length
            Dim Packet(Size + 7) As Byte
            Packet(0) = 4
            Packet(1) = IIf(Last, 1, 0)
            Packet(2) = CByte((Size + 8) >> 8)
            Packet(3) = CByte((Size + 8) And &HFF)
            Packet(6) = PacketID
            Array.Copy(Data, Offset, Packet, 8, Size)
            m_Stream.Write(Packet, 0, Packet.Length)
            Offset += Size
            PacketID = CByte((PacketID + 1) And &HFF)
            If Last Then Exit Do
        Loop
    End Sub

#End Region

#Region " Writing tokens "

    Private Sub B(ByVal Value As Integer)
        m_Out.WriteByte(CByte(Value And &HFF))
    End Sub

    Private Sub U16(ByVal Value As Integer)
        m_Out.Write(BitConverter.GetBytes(CUShort(Value And &HFFFF)), 0, 2)
    End Sub

    Private Sub I32(ByVal Value As Integer)
        m_Out.Write(BitConverter.GetBytes(Value), 0, 4)
    End Sub

    Private Sub I64(ByVal Value As Long)
        m_Out.Write(BitConverter.GetBytes(Value), 0, 8)
    End Sub

    Private Sub Bytes(ByVal Value() As Byte)
        m_Out.Write(Value, 0, Value.Length)
    End Sub

    Private Sub BVarchar(ByVal Value As String)
        B(Value.Length)
        Bytes(Encoding.Unicode.GetBytes(Value))
    End Sub

    Private Sub UsVarchar(ByVal Value As String)
        U16(Value.Length)
        Bytes(Encoding.Unicode.GetBytes(Value))
    End Sub

    ''' <summary>A token whose body is built by Body, preceded by its two-byte length.</summary>
    Private Sub LengthToken(ByVal Token As Integer, ByVal Body As Action)
        Dim Outer As MemoryStream = m_Out
        m_Out = New MemoryStream
        Body()
        Dim Data() As Byte = m_Out.ToArray()
        m_Out = Outer
        B(Token)
        U16(Data.Length)
        Bytes(Data)
    End Sub

    Private Sub EnvChange(ByVal Type As Integer, ByVal NewValue() As Byte, ByVal OldValue() As Byte)
        LengthToken(&HE3, Sub()
                              B(Type)
                              B(NewValue.Length \ IIf(Type = 1 OrElse Type = 4, 2, 1))
                              Bytes(NewValue)
                              B(OldValue.Length \ IIf(Type = 1 OrElse Type = 4, 2, 1))
                              Bytes(OldValue)
                          End Sub)
    End Sub

    Private Sub Done(ByVal Status As Integer, ByVal Command As Integer, ByVal Count As Long, Optional ByVal Token As Integer = &HFD)
        B(Token)
        U16(Status)
        U16(Command)
        I64(Count)
    End Sub

    Private Sub ErrorToken(ByVal ex As Exception, Optional ByVal Number As Integer = 50000, Optional ByVal Severity As Integer = 16)
        Dim Message As String = ex.Message
        Dim pg As PostgresException = TryCast(ex, PostgresException)
        If pg IsNot Nothing Then Message = pg.MessageText
        LengthToken(&HAA, Sub()
                              I32(Number)
                              B(1)
                              B(Severity)
                              UsVarchar(Message)
                              BVarchar("MOTIFSQL")
                              BVarchar("")
                              I32(1)
                          End Sub)
    End Sub

#End Region

#Region " Login "

    Private Sub PreLogin()
        ' Options: version, encryption (not supported), instance, thread id, MARS; then the data.
        Dim Data() As Byte = {&HF, 0, &H7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0}
        Dim Options(,) As Integer = {{0, 6}, {1, 1}, {2, 1}, {3, 4}, {4, 1}}
        Dim Offset As Integer = 5 * 5 + 1
        For i As Integer = 0 To 4
            B(Options(i, 0))
            B(Offset >> 8) : B(Offset)
            B(0) : B(Options(i, 1))
            Offset += Options(i, 1)
        Next
        B(&HFF)
        Bytes(Data)
    End Sub

    Private Shared Function LoginString(ByVal Payload() As Byte, ByVal At As Integer, Optional ByVal Password As Boolean = False) As String
        Dim Offset As Integer = BitConverter.ToUInt16(Payload, At)
        Dim Length As Integer = BitConverter.ToUInt16(Payload, At + 2) * 2
        Dim Data(Length - 1) As Byte
        Array.Copy(Payload, Offset, Data, 0, Length)
        If Password Then
            For i As Integer = 0 To Length - 1
                Dim x As Integer = Data(i) Xor &HA5
                Data(i) = CByte(((x And &HF) << 4) Or (x >> 4))
            Next
        End If
        Return Encoding.Unicode.GetString(Data)
    End Function

    Private Function Login(ByVal Payload() As Byte) As Boolean
        Dim UserName As String = LoginString(Payload, 40)
        Dim Password As String = LoginString(Payload, 44, True)
        Dim Database As String = LoginString(Payload, 68)
        If Database = "" Then Database = "master"
        ' Integrated authentication is always refused here, whereas SQL Server accepts a Windows
        ' login from a trusted domain.
        If (Payload(25) And &H80) <> 0 Then
            ErrorToken(New Exception("Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication."), 18452, 14)
            Done(&H2, 0, 0)
            Return False
        End If
        Try
            m_Pg = Connect(UserName, Password, Database)
        Catch ex As PostgresException When ex.SqlState = "3D000"
            ErrorToken(New Exception("Cannot open database """ & Database & """ requested by the login. The login failed."), 4060, 11)
            Done(&H2, 0, 0)
            Return False
        Catch ex As Exception
            ErrorToken(New Exception("Login failed for user '" & UserName & "'."), 18456, 14)
            Done(&H2, 0, 0)
            Return False
        End Try
        m_Database = Database
        EnvChange(1, Encoding.Unicode.GetBytes(Database), New Byte() {})
        EnvChange(7, Collation, New Byte() {})
        ' The packet size is fixed at PACKET_SIZE and reported as both the old and the new value,
        ' whatever the login asked for, whereas SQL Server takes up the size the client requests
        ' in its login.
        EnvChange(4, Encoding.Unicode.GetBytes(PACKET_SIZE.ToString()), Encoding.Unicode.GetBytes(PACKET_SIZE.ToString()))
        LengthToken(&HAD, Sub()
                              B(1)
                              Bytes(New Byte() {&H74, 0, 0, 4})
                              BVarchar("Microsoft SQL Server")
                              Bytes(New Byte() {15, 0, 7, &HD0})
                          End Sub)
        Done(0, 0, 0)
        Return True
    End Function

    ''' <summary>A PostgreSQL session for the login; databases map by name in any case.</summary>
    Public Shared Function Connect(ByVal UserName As String, ByVal Password As String, ByVal Database As String) As NpgsqlConnection
        Dim csb As New NpgsqlConnectionStringBuilder
        csb.Host = "127.0.0.1"
        csb.Port = Config.PgPort
        csb.Username = UserName
        csb.Password = Password
        csb.Database = Database.ToLowerInvariant()
        csb.Pooling = False
        csb.CommandTimeout = 0
        Dim Connection As New NpgsqlConnection(csb.ToString())
        Connection.Open()
        Return Connection
    End Function

#End Region

#Region " Requests "

    ''' <summary>Skips ALL_HEADERS at the start of a request.</summary>
    Private Shared Function SkipHeaders(ByVal Payload() As Byte) As Integer
        Return BitConverter.ToInt32(Payload, 0)
    End Function

    Private Sub Batch(ByVal Payload() As Byte)
        Dim Offset As Integer = SkipHeaders(Payload)
        Dim Sql As String = Encoding.Unicode.GetString(Payload, Offset, Payload.Length - Offset)
        Dim Statements As List(Of String) = TSql.Translate(Sql)
        For i As Integer = 0 To Statements.Count - 1
            Execute(New NpgsqlCommand(Statements(i), m_Pg), i < Statements.Count - 1)
        Next
        If Statements.Count = 0 Then Done(0, 0, 0)
    End Sub

    ''' <summary>Runs one statement and writes its result set, if any, and its DONE token.</summary>
    Private Sub Execute(ByVal Command As NpgsqlCommand, ByVal More As Boolean)
        Command.CommandTimeout = 0
        Using Reader As NpgsqlDataReader = Command.ExecuteReader()
            If Reader.FieldCount > 0 Then
                Dim Count As Long = WriteResult(Reader)
                Done(&H10 Or IIf(More, 1, 0), &HC1, Count)
            Else
                Done(IIf(Reader.RecordsAffected >= 0, &H10, 0) Or IIf(More, 1, 0), 0, Math.Max(Reader.RecordsAffected, 0))
            End If
        End Using
    End Sub

    Private Enum ColumnKind
        Int
        BigInt
        Float
        Bit
        Text
    End Enum

    ''' <summary>
    ''' Decimal columns are sent as float, and every type not listed here is sent as varchar text in
    ''' code page 1252, whereas SQL Server describes each column with its own type, such as decimal,
    ''' datetime or nvarchar.
    ''' </summary>
    Private Shared Function KindOf(ByVal Type As Type) As ColumnKind
        If Type Is GetType(Integer) OrElse Type Is GetType(Short) Then Return ColumnKind.Int
        If Type Is GetType(Long) Then Return ColumnKind.BigInt
        If Type Is GetType(Double) OrElse Type Is GetType(Single) OrElse Type Is GetType(Decimal) Then Return ColumnKind.Float
        If Type Is GetType(Boolean) Then Return ColumnKind.Bit
        Return ColumnKind.Text
    End Function

    Private Sub TypeInfo(ByVal Kind As ColumnKind)
        Select Case Kind
            Case ColumnKind.Int : B(&H26) : B(4)
            Case ColumnKind.BigInt : B(&H26) : B(8)
            Case ColumnKind.Float : B(&H6D) : B(8)
            Case ColumnKind.Bit : B(&H68) : B(1)
            Case Else : B(&HA7) : U16(8000) : Bytes(Collation)
        End Select
    End Sub

    Private Sub Value(ByVal Kind As ColumnKind, ByVal Data As Object)
        If Data Is Nothing OrElse Data Is DBNull.Value Then
            If Kind = ColumnKind.Text Then U16(&HFFFF) Else B(0)
            Return
        End If
        Select Case Kind
            Case ColumnKind.Int : B(4) : I32(Convert.ToInt32(Data))
            Case ColumnKind.BigInt : B(8) : I64(Convert.ToInt64(Data))
            Case ColumnKind.Float : B(8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(Data)))
            Case ColumnKind.Bit : B(1) : B(IIf(CBool(Data), 1, 0))
            Case Else
                Dim Text() As Byte = Latin1.GetBytes(Convert.ToString(Data, Globalization.CultureInfo.InvariantCulture))
                U16(Text.Length)
                Bytes(Text)
        End Select
    End Sub

    Private Function WriteResult(ByVal Reader As NpgsqlDataReader) As Long
        Dim Kinds(Reader.FieldCount - 1) As ColumnKind
        B(&H81)
        U16(Reader.FieldCount)
        For i As Integer = 0 To Reader.FieldCount - 1
            Kinds(i) = KindOf(Reader.GetFieldType(i))
            I32(0)
            U16(&H9)
            TypeInfo(Kinds(i))
            ' Column names are sent upper-cased, whereas SQL Server keeps them as the query gives
            ' them.
            BVarchar(Reader.GetName(i).ToUpperInvariant())
        Next
        Dim Count As Long = 0
        While Reader.Read()
            B(&HD1)
            For i As Integer = 0 To Reader.FieldCount - 1
                Value(Kinds(i), Reader.GetValue(i))
            Next
            Count += 1
        End While
        Return Count
    End Function

    Private Class RpcParameter
        Public Name As String
        Public Output As Boolean
        Public Kind As ColumnKind
        Public Value As Object
    End Class

    ''' <summary>
    ''' A stored procedure call by name, run as CALL with named arguments; the row a procedure
    ''' with INOUT parameters returns fills the OUTPUT parameters.
    ''' </summary>
    Private Sub Rpc(ByVal Payload() As Byte)
        Dim p As Integer = SkipHeaders(Payload)
        ' Only procedures called by name are understood; SQL Server also accepts a procedure given
        ' by number in place of the name, such as sp_executesql, which is not recognized here.
        Dim NameLength As Integer = BitConverter.ToUInt16(Payload, p)
        p += 2
        Dim ProcName As String = Encoding.Unicode.GetString(Payload, p, NameLength * 2)
        p += NameLength * 2 + 2
        Dim Parameters As New List(Of RpcParameter)
        While p < Payload.Length AndAlso Payload(p) <> &HFF AndAlso Payload(p) <> &H80
            Dim Parameter As New RpcParameter
            Dim Length As Integer = Payload(p)
            Parameter.Name = Encoding.Unicode.GetString(Payload, p + 1, Length * 2)
            p += 1 + Length * 2
            Parameter.Output = (Payload(p) And 1) = 1
            Dim Type As Byte = Payload(p + 1)
            p += 2
            Select Case Type
                Case &H26, &H6D, &H68
                    p += 1
                    Dim Size As Integer = Payload(p)
                    p += 1
                    If Size = 0 Then
                        Parameter.Value = DBNull.Value
                    ElseIf Type = &H68 Then
                        Parameter.Value = Payload(p) <> 0
                    ElseIf Type = &H6D Then
                        Parameter.Value = IIf(Size = 8, BitConverter.ToDouble(Payload, p), CDbl(BitConverter.ToSingle(Payload, p)))
                    ElseIf Size = 8 Then
                        Parameter.Value = BitConverter.ToInt64(Payload, p)
                    Else
                        Parameter.Value = CLng(IIf(Size = 4, BitConverter.ToInt32(Payload, p), IIf(Size = 2, BitConverter.ToInt16(Payload, p), Payload(p))))
                    End If
                    Parameter.Kind = IIf(Type = &H6D, ColumnKind.Float, IIf(Type = &H68, ColumnKind.Bit, IIf(Size = 8, ColumnKind.BigInt, ColumnKind.Int)))
                    p += Size
                Case &HAF, &HA7, &HEF, &HE7
                    p += 2 + 5
                    Dim Size As Integer = BitConverter.ToUInt16(Payload, p)
                    p += 2
                    If Size = &HFFFF Then
                        Parameter.Value = DBNull.Value
                        Size = 0
                    ElseIf Type = &HEF OrElse Type = &HE7 Then
                        Parameter.Value = Encoding.Unicode.GetString(Payload, p, Size)
                    Else
                        Parameter.Value = Latin1.GetString(Payload, p, Size)
                    End If
                    Parameter.Kind = ColumnKind.Text
                    p += Size
                Case Else
                    Throw New NotSupportedException("Parameter type 0x" & Hex(Type) & " is not supported.")
            End Select
            Parameters.Add(Parameter)
        End While

        Dim Command As New NpgsqlCommand("", m_Pg)
        Dim Arguments As New List(Of String)
        For i As Integer = 0 To Parameters.Count - 1
            Arguments.Add(Parameters(i).Name.TrimStart("@"c).ToLowerInvariant() & " => @p" & i)
            Dim Type As NpgsqlDbType = NpgsqlDbType.Text
            Select Case Parameters(i).Kind
                Case ColumnKind.Int : Type = NpgsqlDbType.Integer
                Case ColumnKind.BigInt : Type = NpgsqlDbType.Bigint
                Case ColumnKind.Float : Type = NpgsqlDbType.Double
                Case ColumnKind.Bit : Type = NpgsqlDbType.Boolean
            End Select
            Dim Value As Object = Parameters(i).Value
            If Type = NpgsqlDbType.Integer AndAlso Value IsNot DBNull.Value Then Value = CInt(Value)
            Command.Parameters.Add(New NpgsqlParameter("p" & i, Type) With {.Value = Value})
        Next
        Command.CommandText = "CALL " & ProcName.Replace("[", "").Replace("]", "") & "(" & String.Join(", ", Arguments) & ")"
        Command.CommandTimeout = 0

        Using Reader As NpgsqlDataReader = Command.ExecuteReader()
            If Reader.Read() Then
                For i As Integer = 0 To Parameters.Count - 1
                    If Not Parameters(i).Output Then Continue For
                    For f As Integer = 0 To Reader.FieldCount - 1
                        If String.Equals(Reader.GetName(f), Parameters(i).Name.TrimStart("@"c), StringComparison.OrdinalIgnoreCase) Then
                            B(&HAC)
                            U16(i)
                            BVarchar(Parameters(i).Name)
                            B(1)
                            I32(0)
                            U16(&H9)
                            TypeInfo(Parameters(i).Kind)
                            Value(Parameters(i).Kind, Reader.GetValue(f))
                        End If
                    Next
                Next
            End If
        End Using
        ' The return status is always 0, whereas SQL Server sends the value the procedure returns.
        B(&H79)
        I32(0)
        Done(0, &HE0, 0, &HFE)
    End Sub

    ''' <summary>Begin (at the asked isolation level), commit and rollback.</summary>
    Private Sub TransactionManager(ByVal Payload() As Byte)
        Dim p As Integer = SkipHeaders(Payload)
        Dim Request As Integer = BitConverter.ToUInt16(Payload, p)
        Select Case Request
            Case 5
                Dim Level As IsolationLevel = IsolationLevel.ReadCommitted
                Select Case Payload(p + 2)
                    Case 1 : Level = IsolationLevel.ReadUncommitted
                    Case 3 : Level = IsolationLevel.RepeatableRead
                    Case 4 : Level = IsolationLevel.Serializable
                    Case 5 : Level = IsolationLevel.Snapshot
                End Select
                m_Transaction = m_Pg.BeginTransaction(Level)
                m_TransactionID += 1
                EnvChange(8, BitConverter.GetBytes(m_TransactionID), New Byte() {})
            Case 7, 8
                If m_Transaction IsNot Nothing Then
                    If Request = 7 Then m_Transaction.Commit() Else m_Transaction.Rollback()
                    m_Transaction.Dispose()
                    m_Transaction = Nothing
                End If
                EnvChange(IIf(Request = 7, 9, 10), New Byte() {}, BitConverter.GetBytes(m_TransactionID))
        End Select
        Done(0, 0, 0)
    End Sub

#End Region

End Class
