Imports System.Text
''' <summary>
''' Data access for motif datasets, their per-user scores and user accounts, run through the
''' inherited Connection. Each query is built as SQL text: numbers are appended as they are, and
''' string values have each single quote doubled so that the value stays inside its quoted SQL
''' literal. Reads return the DataTable from Connection.GetDataTable, and writes go through
''' Connection.Execute.
''' </summary>
Public Class MData
    Inherits DAL._DALBase

    ''' <summary>
    ''' Returns one past the highest MOTIF_DATA_HEADER key, or 1 when the table is empty because
    ''' ISNULL turns the missing max into 0. For example, with headers 1 to 7 it returns 8, a value
    ''' that can be passed to InsertMDataHeader.
    ''' </summary>
    Public Function GetMaxMotifDataHeaderID() As Integer
        Dim dt As DataTable
        Dim strSQL As String = "SELECT ISNULL(max(HEADER_ID) ,0) + 1  FROM MOTIF_DATA_HEADER with (nolock)"

        dt = Connection.GetDataTable(strSQL)
        ' The aggregate always yields exactly one row, so row 0 exists, and the object value is
        ' converted to Integer on return.
        Return dt.Rows(0).Item(0)
    End Function
    ''' <summary>
    ''' Unlike GetMaxMotifDataHeaderID, this returns the current highest ID itself, with no +1, and
    ''' returns 0 when MOTIF_DATA is empty.
    ''' </summary>
    Public Function GetMaxMotifDataID() As Integer
        Dim dt As DataTable
        Dim strSQL As String = "SELECT ISNULL(max(ID) ,0) FROM MOTIF_DATA with (nolock)"

        dt = Connection.GetDataTable(strSQL)
        Return dt.Rows(0).Item(0)
    End Function
    Public Function GetMotifDataHeader() As DataTable

        Dim strSQL As String

        strSQL = "select header_id, description from motif_data_header with (nolock)"

        Return Connection.GetDataTable(strSQL)

    End Function
    ''' <summary>
    ''' Lists the data rows of one header and narrows them only by the filters that are set. An
    ''' empty Description or Data string skips that text filter, and a StartID or EndID of 0 leaves
    ''' that end of the ID range open. Flagged = False adds no flag condition, so it returns flagged
    ''' and unflagged rows alike, not only the 'N' rows.
    ''' </summary>
    Public Function GetMotifData(ByVal HeaderID As Integer, ByVal Description As String, ByVal Data As String, ByVal Flagged As Boolean, ByVal StartID As Integer, ByVal EndID As Integer) As DataTable

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("SELECT * FROM MOTIF_DATA md with (nolock) where md.header_id = ")
            .Append(HeaderID)

            If Description <> "" Then
                ' The text is wrapped in % for a contains-match. Only quotes are doubled, so any %
                ' or _ typed by the user still acts as a LIKE wildcard.
                .Append(" and md.description like '%")
                .Append(Description.Replace("'", "''"))
                .Append("%'")
            End If

            If Data <> "" Then
                .Append(" and md.data like '%")
                .Append(Data.Replace("'", "''"))
                .Append("%'")
            End If

            ' The flag is stored as the text 'Y', the same value that UpdateMData writes for True.
            If Flagged = True Then
                .Append(" and md.flagged  = 'Y'")
            End If


            ' Both bounds are inclusive. For example, StartID 10 and EndID 20 keep IDs 10 to 20,
            ' while StartID 10 and EndID 0 keep every ID from 10 up.
            If StartID <> 0 Then
                .Append(" and id >= ")
                .Append(StartID)
            End If

            If EndID <> 0 Then
                .Append(" and id <= ")
                .Append(EndID)
            End If

        End With

        Return Connection.GetDataTable(strSQL.ToString)

    End Function

    ''' <summary>
    ''' Joins each MOTIF_DATA row of the header to MOTIF rows whose header_id equals the data row's
    ''' id. It keeps sequence 1 rows for the given user and applies the same optional text, flag and
    ''' ID-range filters as GetMotifData. Here the range columns are qualified with md because both
    ''' tables are joined.
    ''' </summary>
    Public Function GetMotif(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Description As String, ByVal Data As String, ByVal Flagged As Boolean, ByVal StartID As Integer, ByVal EndID As Integer) As DataTable

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("SELECT * FROM MOTIF_DATA md  with (nolock) left outer join motif m with (nolock) on m.header_id = md.id where sequence = 1 and md.header_id = ")
            .Append(HeaderID)
            .Append(" and m.user_id = ")
            .Append(UserID)

            If Description <> "" Then
                .Append(" and md.description like '%")
                .Append(Description.Replace("'", "''"))
                .Append("%'")
            End If

            If Data <> "" Then
                .Append(" and md.data like '%")
                .Append(Data.Replace("'", "''"))
                .Append("%'")
            End If

            If Flagged = True Then
                .Append(" and md.flagged  = 'Y'")
            End If


            If StartID <> 0 Then
                .Append(" and md.id >= ")
                .Append(StartID)
            End If

            If EndID <> 0 Then
                .Append(" and md.id <= ")
                .Append(EndID)
            End If

            ' Rows come out grouped by data row, and within each data row ordered by rank.
            .Append(" order by md.id, rank")
        End With

        Return Connection.GetDataTable(strSQL.ToString)
    End Function

    ''' <summary>
    ''' Returns the scores stored for one header and user. The six methods below follow the same
    ''' pattern, each against its own score table, matching the tables that the Insert…Score methods
    ''' fill and DeleteMotifScores clears.
    ''' </summary>
    Public Function GetMotif1Score(ByVal HeaderID As Integer, ByVal UserID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT * FROM MOTIF_1_SCORE with (nolock) WHERE M_HEADER_ID = " & HeaderID & " and user_id = " & UserID

        Return Connection.GetDataTable(strSQL)
    End Function
    Public Function GetMotif2Score(ByVal HeaderID As Integer, ByVal UserID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT * FROM MOTIF_2_SCORE with (nolock) WHERE M_HEADER_ID = " & HeaderID & " and user_id = " & UserID

        Return Connection.GetDataTable(strSQL)
    End Function
    Public Function GetMotif3Score(ByVal HeaderID As Integer, ByVal UserID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT * FROM MOTIF_3_SCORE with (nolock) WHERE M_HEADER_ID = " & HeaderID & " and user_id = " & UserID

        Return Connection.GetDataTable(strSQL)
    End Function
    Public Function GetPost1Score(ByVal HeaderID As Integer, ByVal UserID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT * FROM POST_1_SCORE with (nolock) WHERE M_HEADER_ID = " & HeaderID & " and user_id = " & UserID

        Return Connection.GetDataTable(strSQL)
    End Function
    Public Function GetGapScoring_1(ByVal HeaderID As Integer, ByVal UserID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT * FROM GapScoring_1 with (nolock) WHERE M_HEADER_ID = " & HeaderID & " and user_id = " & UserID

        Return Connection.GetDataTable(strSQL)
    End Function
    Public Function GetGapScoring_2(ByVal HeaderID As Integer, ByVal UserID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT * FROM GapScoring_2 with (nolock) WHERE M_HEADER_ID = " & HeaderID & " and user_id = " & UserID

        Return Connection.GetDataTable(strSQL)
    End Function
    Public Function GetGapScoring_3(ByVal HeaderID As Integer, ByVal UserID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT * FROM GapScoring_3 with (nolock) WHERE M_HEADER_ID = " & HeaderID & " and user_id = " & UserID

        Return Connection.GetDataTable(strSQL)
    End Function

    ''' <summary>
    ''' Inserts the header with a key chosen by the caller, not generated here. Description is ByRef
    ''' but is not changed, because Replace returns a new string.
    ''' </summary>
    Public Sub InsertMDataHeader(ByVal HeaderID As Integer, ByRef Description As String)
        Dim strSQL As String

        strSQL = "INSERT INTO MOTIF_DATA_HEADER (HEADER_ID, DESCRIPTION) VALUES ("
        strSQL = strSQL & HeaderID & ",'" & Description.Replace("'", "''") & "')"

        Connection.Execute(strSQL)

    End Sub

    ''' <summary>
    ''' Writes one MOTIF_DATA row. Note the column mapping: DataHeaderId goes to HEADER_ID and
    ''' HeaderID goes to ID, so callers must pass the header key first and the row's own ID second.
    ''' </summary>
    Public Sub InsertMData(ByVal DataHeaderId As Integer, ByVal HeaderID As Integer, ByVal intSequence As Integer, ByRef Description As String, ByRef ProteinName As String, ByRef Data As String)
        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        ' Descriptions over 250 characters are cut to 250 and given "...", making 253 characters.
        ' Because the parameter is ByRef, the caller's variable is shortened as well. For example,
        ' a 300-character description becomes 250 characters plus "...".
        If Description.Length > 250 Then
            Description = Description.Substring(0, 250) & "..."
        End If

        With strSQL
            .Append("INSERT INTO MOTIF_DATA (HEADER_ID, ID, SEQUENCE, DESCRIPTION, PROTEIN_NAME, DATA) VALUES (")
            .Append(DataHeaderId)
            .Append(",")
            .Append(HeaderID)
            .Append(",")
            .Append(intSequence)
            .Append(",'")
            ' Parentheses in the description and protein name are replaced by spaces before the
            ' quotes are doubled. Data keeps its parentheses and only has its quotes doubled.
            .Append(Description.Replace("(", " ").Replace(")", " ").Replace("'", "''"))
            .Append("', '")
            .Append(ProteinName.Replace("(", " ").Replace(")", " ").Replace("'", "''"))
            .Append("', '")
            .Append(Data.Replace("'", "''"))
            .Append("')")
        End With

        ' The full INSERT text is written to the trace listeners before it runs, so a failing
        ' statement can be seen as it was sent.
        System.Diagnostics.Trace.WriteLine(strSQL.ToString)
        Connection.Execute(strSQL.ToString)

    End Sub

    ''' <summary>
    ''' Sets the flag of one data row, identified by both its header and its ID, to 'Y' for True or
    ''' 'N' for False.
    ''' </summary>
    Public Sub UpdateMData(ByVal HeaderId As Integer, ByVal ID As Integer, ByVal FLAG As Boolean)


        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("UPDATE MOTIF_DATA SET FLAGGED = ")
            .Append(IIf(FLAG = True, "'Y'", "'N'"))
            .Append(" where HEADER_ID = ")
            .Append(HeaderId)
            .Append(" and ID = ")
            .Append(ID)
        End With

        Connection.Execute(strSQL.ToString)

    End Sub
    ''' <summary>
    ''' Clears every stored score for one header and user from all seven score tables, one statement
    ''' per table. The Insert…Score methods add rows without removing old ones, so running this
    ''' first keeps a repeated scoring run from leaving duplicate rows.
    ''' </summary>
    Public Sub DeleteMotifScores(ByVal HeaderID As Integer, ByVal UserID As Integer)
        Dim strSQL As String

        strSQL = "DELETE FROM MOTIF_1_SCORE WHERE M_HEADER_ID = " & HeaderID & " AND USER_ID = " & UserID

        Connection.Execute(strSQL)

        strSQL = "DELETE FROM POST_1_SCORE WHERE M_HEADER_ID = " & HeaderID & " AND USER_ID = " & UserID

        Connection.Execute(strSQL)
        strSQL = "DELETE FROM MOTIF_2_SCORE WHERE M_HEADER_ID = " & HeaderID & " AND USER_ID = " & UserID

        Connection.Execute(strSQL)

        strSQL = "DELETE FROM MOTIF_3_SCORE WHERE M_HEADER_ID = " & HeaderID & " AND USER_ID = " & UserID

        Connection.Execute(strSQL)
        strSQL = "DELETE FROM GAPSCORING_1 WHERE M_HEADER_ID = " & HeaderID & " AND USER_ID = " & UserID

        Connection.Execute(strSQL)

        strSQL = "DELETE FROM GAPSCORING_2 WHERE M_HEADER_ID = " & HeaderID & " AND USER_ID = " & UserID

        Connection.Execute(strSQL)
        strSQL = "DELETE FROM GAPSCORING_3 WHERE M_HEADER_ID = " & HeaderID & " AND USER_ID = " & UserID

        Connection.Execute(strSQL)
    End Sub
    ''' <summary>
    ''' Stores one row of 30 position scores under a code for a header and user. P1 to P30 fill
    ''' POSITION_1 to POSITION_30 in order, so the column list and the value list must stay the same
    ''' length and in the same order.
    ''' </summary>
    Public Sub InsertMotif1Score(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Code As String, ByVal P1 As Double, ByVal P2 As Double, ByVal P3 As Double, ByVal P4 As Double, ByVal P5 As Double, ByVal P6 As Double, ByVal P7 As Double, ByVal P8 As Double, ByVal P9 As Double, ByVal P10 As Double, ByVal P11 As Double, ByVal P12 As Double, ByVal P13 As Double, ByVal P14 As Double, ByVal P15 As Double, ByVal P16 As Double, ByVal P17 As Double, ByVal P18 As Double, ByVal P19 As Double, ByVal P20 As Double, ByVal P21 As Double, ByVal P22 As Double, ByVal P23 As Double, ByVal P24 As Double, ByVal P25 As Double, ByVal P26 As Double, ByVal P27 As Double, ByVal P28 As Double, ByVal P29 As Double, ByVal P30 As Double)

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("INSERT INTO MOTIF_1_SCORE(m_header_id, USER_ID, CODE, ")
            .Append("POSITION_1, POSITION_2, POSITION_3, POSITION_4, POSITION_5, POSITION_6, POSITION_7, POSITION_8, POSITION_9, POSITION_10, ")
            .Append("POSITION_11, POSITION_12, POSITION_13, POSITION_14, POSITION_15, POSITION_16, POSITION_17, POSITION_18, POSITION_19, POSITION_20, ")
            .Append("POSITION_21, POSITION_22, POSITION_23, POSITION_24, POSITION_25, POSITION_26, POSITION_27, POSITION_28, POSITION_29, POSITION_30")
            .Append(") VALUES (")
            .Append(HeaderID)
            .Append(",")
            .Append(UserID)
            .Append(",'")
            .Append(Code.Replace("'", "''"))
            .Append("',")
            ' The invariant culture always writes a period as the decimal separator. A culture
            ' that writes 0,5 would otherwise split one value into two and break the value count.
            ' Very large or small numbers may come out in E notation, such as 1E-05.
            .Append(P1.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P2.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P3.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P4.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P5.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P6.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P7.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P8.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P9.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P10.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P11.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P12.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P13.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P14.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P15.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P16.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P17.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P18.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P19.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P20.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P21.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P22.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P23.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P24.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P25.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P26.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P27.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P28.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P29.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P30.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(")")
        End With

        Connection.Execute(strSQL.ToString)

    End Sub

    ''' <summary>
    ''' Same layout and formatting as InsertMotif1Score, writing to POST_1_SCORE.
    ''' </summary>
    Public Sub InsertPost1Score(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Code As String, ByVal P1 As Double, ByVal P2 As Double, ByVal P3 As Double, ByVal P4 As Double, ByVal P5 As Double, ByVal P6 As Double, ByVal P7 As Double, ByVal P8 As Double, ByVal P9 As Double, ByVal P10 As Double, ByVal P11 As Double, ByVal P12 As Double, ByVal P13 As Double, ByVal P14 As Double, ByVal P15 As Double, ByVal P16 As Double, ByVal P17 As Double, ByVal P18 As Double, ByVal P19 As Double, ByVal P20 As Double, ByVal P21 As Double, ByVal P22 As Double, ByVal P23 As Double, ByVal P24 As Double, ByVal P25 As Double, ByVal P26 As Double, ByVal P27 As Double, ByVal P28 As Double, ByVal P29 As Double, ByVal P30 As Double)

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("INSERT INTO POST_1_SCORE(M_HEADER_ID, USER_ID, CODE, ")
            .Append("POSITION_1, POSITION_2, POSITION_3, POSITION_4, POSITION_5, POSITION_6, POSITION_7, POSITION_8, POSITION_9, POSITION_10, ")
            .Append("POSITION_11, POSITION_12, POSITION_13, POSITION_14, POSITION_15, POSITION_16, POSITION_17, POSITION_18, POSITION_19, POSITION_20, ")
            .Append("POSITION_21, POSITION_22, POSITION_23, POSITION_24, POSITION_25, POSITION_26, POSITION_27, POSITION_28, POSITION_29, POSITION_30")
            .Append(") VALUES (")
            .Append(HeaderID)
            .Append(",")
            .Append(UserID)
            .Append(",'")
            .Append(Code.Replace("'", "''"))
            .Append("',")
            .Append(P1.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P2.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P3.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P4.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P5.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P6.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P7.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P8.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P9.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P10.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P11.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P12.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P13.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P14.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P15.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P16.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P17.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P18.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P19.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P20.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P21.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P22.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P23.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P24.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P25.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P26.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P27.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P28.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P29.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P30.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(")")
        End With

        Connection.Execute(strSQL.ToString)

    End Sub
    ''' <summary>
    ''' Same layout and formatting as InsertMotif1Score, writing to MOTIF_2_SCORE.
    ''' </summary>
    Public Sub InsertMotif2Score(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Code As String, ByVal P1 As Double, ByVal P2 As Double, ByVal P3 As Double, ByVal P4 As Double, ByVal P5 As Double, ByVal P6 As Double, ByVal P7 As Double, ByVal P8 As Double, ByVal P9 As Double, ByVal P10 As Double, ByVal P11 As Double, ByVal P12 As Double, ByVal P13 As Double, ByVal P14 As Double, ByVal P15 As Double, ByVal P16 As Double, ByVal P17 As Double, ByVal P18 As Double, ByVal P19 As Double, ByVal P20 As Double, ByVal P21 As Double, ByVal P22 As Double, ByVal P23 As Double, ByVal P24 As Double, ByVal P25 As Double, ByVal P26 As Double, ByVal P27 As Double, ByVal P28 As Double, ByVal P29 As Double, ByVal P30 As Double)

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("INSERT INTO MOTIF_2_SCORE(M_HEADER_ID, USER_ID, CODE, ")
            .Append("POSITION_1, POSITION_2, POSITION_3, POSITION_4, POSITION_5, POSITION_6, POSITION_7, POSITION_8, POSITION_9, POSITION_10, ")
            .Append("POSITION_11, POSITION_12, POSITION_13, POSITION_14, POSITION_15, POSITION_16, POSITION_17, POSITION_18, POSITION_19, POSITION_20, ")
            .Append("POSITION_21, POSITION_22, POSITION_23, POSITION_24, POSITION_25, POSITION_26, POSITION_27, POSITION_28, POSITION_29, POSITION_30")
            .Append(") VALUES (")
            .Append(HeaderID)
            .Append(",")
            .Append(UserID)
            .Append(",'")
            .Append(Code.Replace("'", "''"))
            .Append("',")
            .Append(P1.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P2.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P3.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P4.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P5.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P6.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P7.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P8.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P9.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P10.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P11.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P12.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P13.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P14.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P15.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P16.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P17.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P18.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P19.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P20.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P21.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P22.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P23.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P24.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P25.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P26.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P27.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P28.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P29.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P30.ToString(Globalization.CultureInfo.InvariantCulture))

        End With

        ' The closing parenthesis is added after the With block, which gives the same statement as
        ' the other score inserts.
        strSQL.Append(")")

        Connection.Execute(strSQL.ToString)

    End Sub

    ''' <summary>
    ''' Same layout and formatting as InsertMotif1Score, writing to MOTIF_3_SCORE.
    ''' </summary>
    Public Sub InsertMotif3Score(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Code As String, ByVal P1 As Double, ByVal P2 As Double, ByVal P3 As Double, ByVal P4 As Double, ByVal P5 As Double, ByVal P6 As Double, ByVal P7 As Double, ByVal P8 As Double, ByVal P9 As Double, ByVal P10 As Double, ByVal P11 As Double, ByVal P12 As Double, ByVal P13 As Double, ByVal P14 As Double, ByVal P15 As Double, ByVal P16 As Double, ByVal P17 As Double, ByVal P18 As Double, ByVal P19 As Double, ByVal P20 As Double, ByVal P21 As Double, ByVal P22 As Double, ByVal P23 As Double, ByVal P24 As Double, ByVal P25 As Double, ByVal P26 As Double, ByVal P27 As Double, ByVal P28 As Double, ByVal P29 As Double, ByVal P30 As Double)

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("INSERT INTO MOTIF_3_SCORE (M_HEADER_ID, USER_ID, CODE, ")
            .Append("POSITION_1, POSITION_2, POSITION_3, POSITION_4, POSITION_5, POSITION_6, POSITION_7, POSITION_8, POSITION_9, POSITION_10, ")
            .Append("POSITION_11, POSITION_12, POSITION_13, POSITION_14, POSITION_15, POSITION_16, POSITION_17, POSITION_18, POSITION_19, POSITION_20, ")
            .Append("POSITION_21, POSITION_22, POSITION_23, POSITION_24, POSITION_25, POSITION_26, POSITION_27, POSITION_28, POSITION_29, POSITION_30")
            .Append(") VALUES (")
            .Append(HeaderID)
            .Append(",")
            .Append(UserID)
            .Append(",'")
            .Append(Code.Replace("'", "''"))
            .Append("',")
            .Append(P1.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P2.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P3.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P4.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P5.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P6.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P7.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P8.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P9.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P10.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P11.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P12.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P13.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P14.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P15.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P16.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P17.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P18.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P19.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P20.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P21.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P22.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P23.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P24.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P25.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P26.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P27.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P28.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P29.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(",")
            .Append(P30.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(")")

        End With

        Connection.Execute(strSQL.ToString)

    End Sub
    ''' <summary>
    ''' Stores one score for one gap value of a header and user. Each gap needs its own call, and
    ''' the score uses the invariant culture so the decimal separator is a period.
    ''' </summary>
    Public Sub InsertGap1Score(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Gap As Integer, ByVal P1 As Double)

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("INSERT INTO GAPSCORING_1 (M_HEADER_ID, USER_ID, GAP, SCORE) VALUES (")
            .Append(HeaderID)
            .Append(",")
            .Append(UserID)
            .Append(",")
            .Append(Gap)
            .Append(",")
            .Append(P1.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(")")
        End With

        Connection.Execute(strSQL.ToString)
    End Sub
    ''' <summary>
    ''' Same as InsertGap1Score, writing to GAPSCORING_2.
    ''' </summary>
    Public Sub InsertGap2Score(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Gap As Integer, ByVal P1 As Double)

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("INSERT INTO GAPSCORING_2 (M_HEADER_ID, USER_ID, GAP, SCORE) VALUES (")
            .Append(HeaderID)
            .Append(",")
            .Append(UserID)
            .Append(",")
            .Append(Gap)
            .Append(",")
            .Append(P1.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(")")
        End With

        Connection.Execute(strSQL.ToString)
    End Sub

    ''' <summary>
    ''' Same as InsertGap1Score, writing to GAPSCORING_3.
    ''' </summary>
    Public Sub InsertGap3Score(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Gap As Integer, ByVal P1 As Double)

        Dim strSQL As StringBuilder

        strSQL = New StringBuilder

        With strSQL
            .Append("INSERT INTO GAPSCORING_3 (M_HEADER_ID, USER_ID, GAP, SCORE) VALUES (")
            .Append(HeaderID)
            .Append(",")
            .Append(UserID)
            .Append(",")
            .Append(Gap)
            .Append(",")
            .Append(P1.ToString(Globalization.CultureInfo.InvariantCulture))
            .Append(")")
        End With

        Connection.Execute(strSQL.ToString)
    End Sub

    ''' <summary>
    ''' Runs the CREATE_MOTIF_V3 stored procedure for one thread's share of a header. The values are
    ''' passed as typed SqlCommand parameters rather than joined into the SQL text.
    ''' </summary>
    Public Sub CreateMotif(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal Flagged As Boolean, ByVal ThreadID As Integer)
        Dim proc As New SqlClient.SqlCommand("CREATE_MOTIF_V3")

        proc.CommandType = CommandType.StoredProcedure
        ' A CommandTimeout of 0 means SqlCommand waits without limit, so a long procedure run is
        ' never cut off by a timeout.
        proc.CommandTimeout = 0

        With proc.Parameters
            .Add("@HEADER_ID", SqlDbType.Int).Value = HeaderID
            .Add("@USER_ID", SqlDbType.Int).Value = UserID
            .Add("@THREAD_ID", SqlDbType.Int).Value = ThreadID
            ' True is sent as "Y" and False as an empty string, not "N", so the procedure sees
            ' only these two values.
            .Add("@FLAGGED", SqlDbType.Char, 1).Value = IIf(Flagged = True, "Y", "")
        End With

        Connection.Execute(proc)

    End Sub
    ''' <summary>
    ''' Returns True when a row matches both the trimmed user name and the password. The password is
    ''' not trimmed, so surrounding spaces must match exactly.
    ''' </summary>
    Public Function VerifyUser(ByVal UserName As String, ByRef UserID As Integer, ByVal Password As String) As Boolean
        Dim dt As DataTable
        Dim strSQL As New StringBuilder


        With strSQL
            .Append("SELECT USER_ID, PASSWORD FROM USERS WITH (NOLOCK) WHERE USER_NAME = '")
            .Append(UserName.Trim.Replace("'", "''"))
            .Append("' and password = '")
            .Append(Password.Replace("'", "''"))
            .Append("'")
        End With

        dt = Connection.GetDataTable(strSQL.ToString)


        If dt.Rows.Count > 0 Then
            ' UserID is written only on a match. On failure the caller's variable keeps whatever
            ' value it had before the call.
            UserID = dt.Rows(0)("USER_ID")
        End If

        Return dt.Rows.Count > 0

    End Function
    ''' <summary>
    ''' Adds a user only if no row already has the trimmed name, and returns False without inserting
    ''' when one does. The existence check and the insert are two separate statements.
    ''' </summary>
    Public Function CreateUser(ByVal UserName As String, ByVal Password As String) As Boolean
        Dim dt As DataTable
        Dim strSQL As New StringBuilder

        Dim strInsertSQL As StringBuilder

        With strSQL
            .Append("SELECT PASSWORD FROM USERS WITH (NOLOCK) WHERE USER_NAME = '")
            .Append(UserName.Trim.Replace("'", "''"))
            .Append("'")
        End With

        dt = Connection.GetDataTable(strSQL.ToString)


        If dt.Rows.Count > 0 Then
            Return False
        End If

        strInsertSQL = New StringBuilder

        With strInsertSQL
            .Append("INSERT INTO USERS (USER_NAME, PASSWORD) VALUES ('")
            ' The name is trimmed the same way as in the lookup above and in VerifyUser, so "bob "
            ' and "bob" count as the same user.
            .Append(UserName.Trim.Replace("'", "''"))
            .Append("', '")
            .Append(Password.Replace("'", "''"))
            .Append("')")
        End With

        Connection.Execute(strInsertSQL.ToString)


        Return True

    End Function
    ''' <summary>
    ''' Counts the data rows of a header, or only its 'Y'-flagged rows when ProcessFlagged is True.
    ''' This is the count that GetProgressPercentage expects as intDataCount.
    ''' </summary>
    Public Function GetDataRowCount(ByVal HeaderID As Integer, ByVal ProcessFlagged As Boolean) As Integer
        Dim dt As DataTable
        Dim strSQL As New StringBuilder

        With strSQL
            .Append(" select count(id) from motif_data with (nolock) where header_id = ")
            .Append(HeaderID)
            If ProcessFlagged = True Then
                .Append(" AND FLAGGED = 'Y'")
            End If
        End With

        dt = Connection.GetDataTable(strSQL.ToString)

        ' COUNT returns one row even when nothing matches, so this normally returns that count,
        ' including 0. The Else branch covers an empty result table.
        If dt.Rows.Count > 0 Then
            Return dt.Rows(0).Item(0)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Runs the ALLOCATE_MOTIF_PER_THREAD procedure, which takes a thread limit for a header and
    ''' user. It uses the same unlimited timeout and "Y"-or-empty flag convention as CreateMotif.
    ''' </summary>
    Public Sub ALLOCATE_MOTIF_PER_THREAD(ByVal HeaderID As Integer, ByVal Flagged As String, ByVal UserID As Integer, ByVal MaxThreads As Integer)
        Dim proc As New SqlClient.SqlCommand("ALLOCATE_MOTIF_PER_THREAD")

        proc.CommandType = CommandType.StoredProcedure
        proc.CommandTimeout = 0

        With proc.Parameters
            .Add("@HEADER_ID", SqlDbType.Int).Value = HeaderID
            .Add("@USER_ID", SqlDbType.Int).Value = UserID
            ' Flagged is a String that IIf converts to Boolean, so it must hold text such as
            ' "True", "False" or a number. Other text raises InvalidCastException before the
            ' procedure runs.
            .Add("@FLAGGED", SqlDbType.Char, 1).Value = IIf(Flagged, "Y", "")
            .Add("@MAX_THREADS", SqlDbType.Int).Value = MaxThreads
        End With

        Connection.Execute(proc)

    End Sub
    Public Function FindMotifCount(ByVal HeaderID As Integer) As Integer
        Dim proc As New SqlClient.SqlCommand("FIND_MOTIF_COUNT")

        proc.CommandType = CommandType.StoredProcedure
        proc.CommandTimeout = 0

        With proc.Parameters
            .Add("@HEADER_ID", SqlDbType.Int).Value = HeaderID
            .Add("@COUNT", SqlDbType.Int).Direction = ParameterDirection.Output
        End With

        Connection.Execute(proc)

        Return proc.Parameters("@COUNT").Value

    End Function
    ''' <summary>
    ''' Reports progress as the number of MOTIF rows for the header and user, measured against 10
    ''' rows for each data row. It returns the percentage rounded to 2 places and passes back
    ''' intCompleted as the row count divided by 10. For example, 25 rows with intDataCount 5 give
    ''' 25 / 50 × 100 = 50.0, and intCompleted = 2.5 rounds half-to-even to 2.
    ''' </summary>
    Public Function GetProgressPercentage(ByVal HeaderID As Integer, ByVal UserID As Integer, ByVal intDataCount As Integer, ByRef intCompleted As Integer) As Double
        Dim dt As DataTable
        Dim strSQL As New StringBuilder
        Dim dblReturn As Double
        Dim dblCurrentCount As Double

        With strSQL
            .Append("SELECT COUNT(*) REC_COUNT FROM MOTIF WITH (NOLOCK) WHERE M_HEADER_ID = ")
            .Append(HeaderID)
            .Append(" and user_id = ")
            .Append(UserID)
        End With
        dt = Connection.GetDataTable(strSQL.ToString)

        If dt.Rows.Count > 0 Then
            dblCurrentCount = dt.Rows(0).Item(0)
            ' Assigning the Double to an Integer rounds to the nearest whole number, with halves
            ' going to the even number, so 35 rows give 4 and 45 rows also give 4.
            intCompleted = dblCurrentCount / 10
            ' With a count of 0, dblReturn keeps its default of 0. With a nonzero count and
            ' intDataCount 0, Double division gives Infinity instead of throwing.
            If dblCurrentCount <> 0 Then
                dblReturn = Math.Round((dblCurrentCount / ((10 * intDataCount)) * 100), 2)
            Else

            End If
        Else
            dblReturn = 0
        End If


        Return dblReturn

    End Function
    ''' <summary>
    ''' Reads every column of the GetBreakupByID table-valued function for one header.
    ''' </summary>
    Public Function GetBreakupByID(ByVal HeaderID As Integer) As DataTable

        Dim strSQL As String

        strSQL = "select * from GetBreakupByID(" & HeaderID & ")"

        Return Connection.GetDataTable(strSQL)

    End Function
    ''' <summary>
    ''' Turns IDENTITY_INSERT on for MOTIF_DATA, which lets rows be inserted with explicit ID values
    ''' like the ones InsertMData writes. SQL Server keeps this setting per session and allows it on
    ''' one table at a time, so it only affects inserts sent over the same connection.
    ''' </summary>
    Public Sub DisableMotifDataIdentity()
        Dim strSQL As String

        strSQL = "SET IDENTITY_INSERT MOTIF_DATA on"
        Connection.Execute(strSQL)

    End Sub
    ''' <summary>
    ''' Releases the inherited Connection and ignores any exception, so calling this twice or on a
    ''' broken connection does not throw.
    ''' </summary>
    Public Sub Dispose()
        Try
            Connection.Dispose()
        Catch

        End Try
    End Sub



End Class
