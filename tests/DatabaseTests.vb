Imports MotifScore
Imports MotifScore.DAL.Connections
Imports MotifScore.Globals

''' <summary>The program's data access through SqlClient and the SQL Server stand-in.</summary>
Public Class DatabaseTests

    Public Sub New()
        Db.Fresh()
    End Sub

    <Fact>
    Public Sub TestConnection_SucceedsWithTheRightPasswordAndFailsWithAWrongOne()
        ' TestConnection reads its settings from the key file on each call: the same call returns
        ' Failed once the file holds a connection string whose password has been replaced by
        ' "wrong".
        Assert.Equal(ConnectionStatus.Success, MOTIF_DB.TestConnection())
        File.WriteAllText(ApplicationGlobals.KeyFile, Db.ConnectionString().Replace(Db.Password, "wrong"))
        Assert.Equal(ConnectionStatus.Failed, MOTIF_DB.TestConnection())
    End Sub

    <Fact>
    Public Sub CreateUser_OnceOnly_AndVerifyUserChecksThePassword()
        Dim Gateway As New MData
        ' A second CreateUser for a name that already exists returns False even with a different
        ' password, and the count below confirms it added no second row.
        Assert.True(Gateway.CreateUser("ann", "secret"))
        Assert.False(Gateway.CreateUser("ann", "other"))
        Dim ID As Integer
        ' ID is filled through the ByRef argument. The wrong password returns False, and after the
        ' right one ID holds the user_id stored for "ann".
        Assert.False(Gateway.VerifyUser("ann", ID, "wrong"))
        Assert.True(Gateway.VerifyUser("ann", ID, "secret"))
        Assert.Equal(CInt(Db.Scalar("SELECT user_id FROM users WHERE user_name = 'ann'")), ID)
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM users")))
        Gateway.Dispose()
    End Sub

    <Fact>
    Public Sub Transaction_CommitKeepsAndRollbackDropsTheRows()
        Dim Gateway As New MData
        ' The shared connection stays open across both transactions, so every insert between Begin
        ' and Commit or Rollback runs on one connection.
        Gateway.OpenSharedConnection()
        Gateway.BeginTransaction()
        Gateway.DisableMotifDataIdentity()
        Gateway.InsertMDataHeader(1, "kept")
        Gateway.InsertMData(1, 1, 1, "P1", "SYM", "ACDE")
        Gateway.CommitTransaction()
        Gateway.BeginTransaction()
        Gateway.InsertMDataHeader(2, "dropped")
        Gateway.InsertMData(2, 2, 1, "P2", "SYM", "ACDE")
        ' The rollback drops header 2 and data row 2, so only "kept" and one motif_data row remain
        ' after the connection closes.
        Gateway.RollbackTransaction()
        Gateway.CloseSharedConnection()
        Assert.Equal("kept", Db.Scalar("SELECT string_agg(description, ',') FROM motif_data_header"))
        Assert.Equal(1L, CLng(Db.Scalar("SELECT count(*) FROM motif_data")))
        ' The test expects 2 from GetMaxMotifDataHeaderID even though header 2 was rolled back,
        ' and 1 from GetMaxMotifDataID.
        Assert.Equal(2, Gateway.GetMaxMotifDataHeaderID())
        Assert.Equal(1, Gateway.GetMaxMotifDataID())
    End Sub

    <Fact>
    Public Sub GetMotifData_FiltersByDescriptionDataFlagAndIdRange()
        ' Header 1 holds ids 1 to 3 and header 2 holds id 4, so id 4 must never appear in a result
        ' for header 1.
        Db.Exec("INSERT INTO motif_data (header_id, id, sequence, flagged, description, protein_name, data) VALUES " & _
                "(1, 1, 1, 'Y', 'alpha', 'A', 'AAAC'), (1, 2, 1, 'N', 'beta', 'B', 'CCCA'), (1, 3, 1, 'Y', 'alphabet', 'C', 'GGGG'), (2, 4, 1, 'Y', 'alpha', 'D', 'AAAC')")
        Dim Gateway As New MData
        ' The ids are sorted as strings, which orders correctly only while every id is a single
        ' digit.
        Dim Ids = Function(dt As DataTable) String.Join(",", dt.Rows.Cast(Of DataRow).Select(Function(r) r("ID").ToString()).OrderBy(Function(s) s))
        Assert.Equal("1,2,3", Ids(Gateway.GetMotifData(1, "", "", False, 0, 0)))
        ' "alpha" matches both "alpha" (id 1) and "alphabet" (id 3), so the description filter is
        ' not an exact match.
        Assert.Equal("1,3", Ids(Gateway.GetMotifData(1, "alpha", "", False, 0, 0)))
        ' The data filter "C" matches AAAC and CCCA but not GGGG.
        Assert.Equal("1,2", Ids(Gateway.GetMotifData(1, "", "C", False, 0, 0)))
        Assert.Equal("1,3", Ids(Gateway.GetMotifData(1, "", "", True, 0, 0)))
        ' The range 2 to 3 keeps both ends, and the 0, 0 passed in the other calls applies no
        ' range at all.
        Assert.Equal("2,3", Ids(Gateway.GetMotifData(1, "", "", False, 2, 3)))
        Gateway.Dispose()
    End Sub

    <Fact>
    Public Sub FindMotifCount_ReturnsTheDataSetsMotifRowsThroughItsOutputParameter()
        ' Seven motif rows for data set 5 and one for data set 6, so FindMotifCount(5) must return
        ' 7 and the unused set 8 must return 0.
        Db.Exec("INSERT INTO motif (m_header_id, user_id, header_id, rank) SELECT 5, 1, 9, g FROM generate_series(1, 7) g")
        Db.Exec("INSERT INTO motif (m_header_id, user_id, header_id, rank) VALUES (6, 1, 10, 1)")
        Dim Gateway As New MData
        Assert.Equal(7, Gateway.FindMotifCount(5))
        Assert.Equal(0, Gateway.FindMotifCount(8))
        Gateway.Dispose()
    End Sub

    <Fact>
    Public Sub GetBreakupByID_SplitsTheIdsIntoRangesOfAtMost65000MotifRows()
        ' IDs 1 to 5 hold 30000, 30000, 10000, 0 and 40000 rows.
        Db.Exec("INSERT INTO motif_data (header_id, id, sequence, data) SELECT 3, g, 1, 'A' FROM generate_series(1, 5) g")
        ' g 1 to 30000 goes to id 1, 30001 to 60000 to id 2, 60001 to 70000 to id 3 and 70001 to
        ' 110000 to id 5, giving 30000, 30000, 10000 and 40000 rows, with none for id 4.
        Db.Exec("INSERT INTO motif (m_header_id, user_id, header_id) SELECT 3, 1, CASE WHEN g <= 30000 THEN 1 WHEN g <= 60000 THEN 2 WHEN g <= 70000 THEN 3 ELSE 5 END FROM generate_series(1, 110000) g")
        Dim Gateway As New MData
        Dim Ranges As DataTable = Gateway.GetBreakupByID(3)
        Gateway.Dispose()
        ' Ids 1 and 2 together hold 60000 rows, which stays within 65000. Adding id 3 would make
        ' 70000, so a new range starts at 3. Ids 3 to 5 hold 10000 + 0 + 40000 = 50000. Id 4,
        ' which has no rows, still falls inside a range.
        Assert.Equal("1-2,3-5", String.Join(",", Ranges.Rows.Cast(Of DataRow).Select(Function(r) r("START_ID") & "-" & r("END_ID"))))
    End Sub

End Class
