' Stand-in for SQL Server and its tools, which can't be had here. "server" listens for TDS on
' 127.0.0.1 and answers SQL Server Browser requests; "osql", "bcp" and "cmd" stand in for the
' tools and the Windows command interpreter that frmConnection's Install.Bat needs.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Config
    Public ReadOnly Property PgPort() As Integer
        Get
            Return CInt(Setting("MOTIF_PG_PORT", "54330"))
        End Get
    End Property

    Public ReadOnly Property SqlPort() As Integer
        Get
            Return CInt(Setting("MOTIF_SQL_PORT", "1433"))
        End Get
    End Property

    Private Function Setting(ByVal Name As String, ByVal DefaultValue As String) As String
        Dim Value As String = Environment.GetEnvironmentVariable(Name)
        Return IIf(String.IsNullOrEmpty(Value), DefaultValue, Value)
    End Function
End Module

Public Module Program

    Public Function Main(ByVal Args() As String) As Integer
        Dim Rest() As String = Args.Skip(1).ToArray()
        Select Case If(Args.Length > 0, Args(0), "")
            Case "server" : Serve() : Return 0
            Case "osql" : Return Tools.Osql(Rest, Environment.CurrentDirectory)
            Case "bcp" : Return Tools.Bcp(Rest, Environment.CurrentDirectory)
            Case "cmd" : Return Tools.Shell(Rest)
        End Select
        Console.Error.WriteLine("usage: SqlServerStandIn server | osql ... | bcp ... | cmd /c FILE.bat")
        Return 2
    End Function

    Private Sub Serve()
        Dim Browser As New Thread(AddressOf AnswerBrowser)
        Browser.IsBackground = True
        Browser.Start()
        Dim Listener As New TcpListener(IPAddress.Loopback, Config.SqlPort)
        Listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & Config.SqlPort)
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            Client.NoDelay = True
            Dim Session As New TdsSession(Client)
            Dim Worker As New Thread(AddressOf Session.Run)
            Worker.IsBackground = True
            Worker.Start()
        Loop
    End Sub

    ''' <summary>SQL Server Browser: names this server's TCP port for any instance asked for.</summary>
    Private Sub AnswerBrowser()
        Try
            ' Unlike SQL Server Browser, which listens on all interfaces, this binds to loopback
            ' only, so it answers requests from this machine alone.
            Using Udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
                Do
                    Dim From As New IPEndPoint(IPAddress.Any, 0)
                    Dim Request() As Byte = Udp.Receive(From)
                    ' Only requests of types 3 and 4 get a reply here; the broadcast (2) and DAC
                    ' (15) requests that SQL Server Browser also answers are dropped.
                    If Request.Length = 0 OrElse (Request(0) <> 3 AndAlso Request(0) <> 4) Then Continue Do
                    Dim Instance As String = "MSSQLSERVER"
                    If Request(0) = 4 Then Instance = Encoding.ASCII.GetString(Request, 1, Request.Length - 1).TrimEnd(ChrW(0))
                    Dim Text() As Byte = Encoding.ASCII.GetBytes("ServerName;" & Environment.MachineName & ";InstanceName;" & Instance & _
                        ";IsClustered;No;Version;15.0.2000.5;tcp;" & Config.SqlPort & ";;")
                    Dim Response(Text.Length + 2) As Byte
                    Response(0) = 5
                    Response(1) = CByte(Text.Length And &HFF)
                    Response(2) = CByte(Text.Length >> 8)
                    Array.Copy(Text, 0, Response, 3, Text.Length)
                    Udp.Send(Response, Response.Length, From)
                Loop
            End Using
        Catch ex As SocketException
            Console.Error.WriteLine("SQL Server Browser stand-in not started: " & ex.Message)
        End Try
    End Sub

End Module
