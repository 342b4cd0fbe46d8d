' Wraps one SqlConnection for the data layer. _DataAccess opens it in its constructor and runs
' text or caller-built commands through fill, execute and scalar helpers, attaching the pending
' transaction whenever one was begun. _DALBase sits above it with two modes. In the first,
' Connection makes a throwaway connection on demand and CloseConnection frees it. In the second,
' OpenSharedConnection creates a connection that CloseConnection leaves alone, so several calls
' can share one transaction. BeginTransaction needs that connection to exist, and
' CommitTransaction, RollbackTransaction or CloseSharedConnection ends the transaction; disposal
' rolls back anything still uncommitted.
Imports System.Data.SqlClient
Imports System.Exception
Imports MotifScore.Utils

Namespace DAL
    Public MustInherit Class _DataAccess
        Implements IDisposable

        ''' <summary>
        ''' myTrans and bolInTransaction together describe the single pending transaction; each
        ''' command helper checks the flag before attaching myTrans.
        ''' </summary>
        Friend dbConn As SqlConnection
        Friend myDA As SqlDataAdapter
        Friend myTrans As SqlTransaction
        Friend bolInTransaction As Boolean
        ''' <summary>
        ''' The connection opens immediately, so a bad connection string or unreachable server
        ''' throws out of New, which is what TestConnection relies on.
        ''' </summary>
        Public Sub New(ByVal ConnectionString As String)
            dbConn = New SqlConnection(ConnectionString)
            Open()
        End Sub
        Public ReadOnly Property DataSource() As String
            Get
                Return dbConn.DataSource
            End Get
        End Property
        Public ReadOnly Property ServerVersion() As String
            Get
                Return dbConn.ServerVersion
            End Get
        End Property

        ''' <summary>
        ''' An already open connection is left as is, and a connecting one gets a one-second wait
        ''' before the Closed check; failures surface as exceptions from dbConn.Open, not as a False
        ''' return.
        ''' </summary>
        Friend Function Open() As Boolean
            If dbConn.State = ConnectionState.Connecting Then
                System.Threading.Thread.Sleep(1000)
            End If
            If dbConn.State = ConnectionState.Closed Then
                dbConn.Open()
            End If
            Disposed = False
            Return True
        End Function
        Public ReadOnly Property DBConnection() As SqlConnection
            Get
                Return dbConn
            End Get
        End Property
        Public Function BeginTrans() As Boolean
            ' Serializable is the strictest isolation level and holds range locks until commit or
            ' rollback; SqlConnection allows one pending local transaction, so calling this again
            ' before ending the first throws.
            myTrans = dbConn.BeginTransaction(IsolationLevel.Serializable)
            bolInTransaction = True
        End Function
        Public Function CommitTrans() As Boolean
            myTrans.Commit()
            bolInTransaction = False
        End Function
        Public Function Rollback() As Boolean
            ' Without a pending transaction this only clears the flag, so calling Rollback twice
            ' or with nothing begun does nothing to the database.
            If bolInTransaction Then
                myTrans.Rollback()
            End If
            bolInTransaction = False
        End Function
        Public Function GetDataTable(ByVal sSQL As String) As DataTable
            Dim myDT As New DataTable
            Dim myCommand As New SqlCommand(sSQL)
            myCommand.CommandType = CommandType.Text
            ' The value is in seconds, so 6000 allows 100 minutes; the other helpers keep whatever
            ' timeout the command already has, 30 seconds for a new SqlCommand.
            myCommand.CommandTimeout = 6000
            myCommand.Connection = dbConn
            ' SqlClient rejects a command on a connection with a pending local transaction unless
            ' the command carries that transaction, so every helper repeats this check.
            If bolInTransaction Then
                myCommand.Transaction = myTrans
            End If
            myDA = New SqlDataAdapter(myCommand)
            With myDA
                ' Fill leaves an already open connection open, so the connection stays usable for
                ' later calls; the disposed adapter is still referenced by myDA until Dispose.
                .Fill(myDT)
                .Dispose()
            End With

            Return myDT
        End Function
        ''' <summary>
        ''' The caller's command is rebound to this connection and transaction, replacing any
        ''' connection it had; its parameters and timeout are used as given.
        ''' </summary>
        Public Function GetDataTable(ByVal sCommand As SqlCommand) As DataTable
            Dim myDT As New DataTable
            myDA = New SqlDataAdapter
            sCommand.Connection = dbConn
            If bolInTransaction Then
                sCommand.Transaction = myTrans
            End If
            With myDA
                .SelectCommand = sCommand
                .Fill(myDT)
                .Dispose()
            End With
            Return myDT

        End Function
        Public Function GetDataSet(ByVal sSQL As String) As DataSet
            Dim myDS As New DataSet
            Dim myCommand As New SqlCommand(sSQL)
            myCommand.CommandType = CommandType.Text
            myCommand.Connection = dbConn
            If bolInTransaction Then
                myCommand.Transaction = myTrans
            End If
            myDA = New SqlDataAdapter(myCommand)
            With myDA
                .Fill(myDS)
                .Dispose()
            End With

            Return myDS
        End Function
        Public Function GetDataSet(ByVal sCommand As SqlCommand) As DataSet
            Dim myDS As New DataSet
            myDA = New SqlDataAdapter
            sCommand.Connection = dbConn
            If bolInTransaction Then
                sCommand.Transaction = myTrans
            End If
            With myDA
                .SelectCommand = sCommand

                .Fill(myDS)
                .Dispose()
            End With
            Return myDS

        End Function
        Public Sub GetDataSet(ByRef myDS As DataSet, ByVal sCommand As SqlCommand)
            myDA = New SqlDataAdapter
            sCommand.Connection = dbConn
            If bolInTransaction Then
                sCommand.Transaction = myTrans
            End If
            With myDA
                .SelectCommand = sCommand
                ' Rows go into the table named like the dataset's first table, so myDS must
                ' already hold at least one table; for example, if Tables(0) is named Motif, rows
                ' land there instead of in a new table called Table.
                .Fill(myDS, myDS.Tables(0).TableName)

                .Dispose()
            End With

        End Sub
        Public Function GetSingleTypedDataset(ByVal sSQL As String, ByVal ds As DataSet)
            ' The adapter is built from the SQL text and this connection, and the same ds instance
            ' that was passed in is returned, typed as Object because no return type is declared.
            myDA = New SqlDataAdapter(sSQL, dbConn)
            myDA.Fill(ds, ds.Tables(0).TableName)
            Return ds
        End Function
        Public Function Execute(ByVal sSQL As String) As Long
            Dim myCommand As New SqlCommand(sSQL)
            If bolInTransaction Then
                myCommand.Transaction = myTrans
            End If

            Dim RetVal As Long

            myCommand.Connection = dbConn
            ' ExecuteNonQuery gives the number of rows affected, widened here to Long, and -1 for
            ' statements other than INSERT, UPDATE and DELETE.
            RetVal = myCommand.ExecuteNonQuery()
            myCommand.Dispose()
            Return RetVal
        End Function
        Public Function Execute(ByRef sCommand As SqlCommand) As Long
            If bolInTransaction Then
                sCommand.Transaction = myTrans
            End If
            Dim RetVal As Long
            sCommand.Connection = dbConn

            ' The caller keeps ownership of this command, since it is not disposed here, unlike in
            ' the ByRef ExecuteScalar overload.
            RetVal = sCommand.ExecuteNonQuery()

            Return RetVal

        End Function
        Public Function ExecuteScalar(ByVal sSQL As String) As Object
            Dim returnValue As Object
            Dim myCommand As New SqlCommand(sSQL)
            If bolInTransaction Then
                myCommand.Transaction = myTrans
            End If
            myCommand.Connection = dbConn
            ' ExecuteScalar yields the first column of the first row, Nothing when the query
            ' returns no rows and DBNull.Value when that cell is null.
            returnValue = myCommand.ExecuteScalar()
            myCommand.Dispose()
            Return returnValue
        End Function
        Public Function ExecuteScalar(ByRef sCommand As SqlCommand) As Object
            Dim returnValue As Object
            If bolInTransaction Then
                sCommand.Transaction = myTrans
            End If
            sCommand.Connection = dbConn
            returnValue = sCommand.ExecuteScalar()
            ' The caller's command is disposed after use, so it cannot be reused for another call.
            sCommand.Dispose()
            Return returnValue
        End Function
        Private Disposed As Boolean
        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            ' Any transaction still open is rolled back, so work that was not committed is
            ' discarded. A failed rollback (a broken connection) is logged, and the connection is
            ' still released below.
            If bolInTransaction Then
                Try
                    myTrans.Rollback()
                Catch ex As Exception
                    CommonRoutines.LogError(ex, EventLogEntryType.Error, "Error while Disposing DataAccess Object")
                End Try
            End If
            If Not myDA Is Nothing Then
                myDA.Dispose()
            End If
            ' Close and Dispose are tried in turn; if Close throws, the error is logged and
            ' Dispose plus a forced collection still run so the connection handle is released.
            Try

                dbConn.Close()
                dbConn.Dispose()

            Catch ex As Exception
                CommonRoutines.LogError(ex, EventLogEntryType.Error, "Error while Disposing DataAccess Object")
                dbConn.Dispose()
                GC.Collect()
            End Try
            Disposed = True
        End Sub
    End Class

    ''' <summary>
    ''' Gives data classes one connection slot, dbsConn, that is either created per call or held
    ''' open by the caller across calls.
    ''' </summary>
    Public MustInherit Class _DALBase
        Friend dbsConn As Connections.MOTIF_DB
        ''' <summary>
        ''' True while the caller owns dbsConn through OpenSharedConnection and
        ''' CloseSharedConnection; CloseConnection checks it to keep a shared connection alive.
        ''' </summary>
        Friend ExplicitConnection As Boolean
        Private m_InTransaction As Boolean = False
        Public ReadOnly Property InTransaction() As Boolean
            Get
                Return m_InTransaction
            End Get
        End Property
        ''' <summary>
        ''' Lazily creates a per-call connection. For example, with no shared connection open, the
        ''' first read creates one and CloseConnection frees it, so the next read creates a fresh
        ''' one; after OpenSharedConnection the same instance comes back each time.
        ''' </summary>
        Friend ReadOnly Property Connection() As Connections.MOTIF_DB
            Get
                If dbsConn Is Nothing Then
                    ExplicitConnection = False
                    dbsConn = New Connections.MOTIF_DB()
                End If
                Return dbsConn
            End Get
        End Property
        ''' <summary>
        ''' Expects dbsConn to be set, usually by reading Connection first; a shared connection is
        ''' left open for the caller to close.
        ''' </summary>
        Friend Sub CloseConnection()
            If Not ExplicitConnection Then
                dbsConn.Dispose()
                dbsConn = Nothing
            End If

        End Sub
        Public Function OpenSharedConnection() As Boolean
            ' The new connection is assigned over whatever dbsConn held, so any earlier connection
            ' should be closed first.
            dbsConn = New Connections.MOTIF_DB()
            ExplicitConnection = True
            Return True
        End Function
        Public Function BeginTransaction() As Boolean
            ' Needs dbsConn to exist already; m_InTransaction mirrors the connection's own flag so
            ' callers can test InTransaction.
            dbsConn.BeginTrans()
            m_InTransaction = True
            Return True
        End Function
        Public Function CommitTransaction() As Boolean
            dbsConn.CommitTrans()
            m_InTransaction = False
            Return True
        End Function
        Public Function RollbackTransaction() As Boolean
            ' The flag is cleared before the rollback call, so InTransaction reads False even if
            ' the rollback throws.
            m_InTransaction = False
            dbsConn.Rollback()
            Return True
        End Function
        Public Function CloseSharedConnection() As Boolean
            m_InTransaction = False
            ' Disposing rolls back any uncommitted transaction, so closing the shared connection
            ' without committing discards that work.
            dbsConn.Dispose()
            dbsConn = Nothing
            ExplicitConnection = False
            Return True
        End Function

        Public ReadOnly Property DataSource() As String
            Get
                ' Each read opens and disposes its own temporary connection, separate from
                ' dbsConn; assigning to the property name sets the value returned.
                Dim tmpMotif_DB_Connection As Connections.MOTIF_DB = New Connections.MOTIF_DB
                DataSource = tmpMotif_DB_Connection.DataSource
                tmpMotif_DB_Connection.Dispose()
            End Get
        End Property
        Public ReadOnly Property ServerVersion() As String
            Get
                Dim tmpMotif_DB_Connection As Connections.MOTIF_DB = New Connections.MOTIF_DB
                ServerVersion = tmpMotif_DB_Connection.ServerVersion
                tmpMotif_DB_Connection.Dispose()
            End Get
        End Property
    End Class




End Namespace
