' A DataTable with one row per record. Each row holds a flag, a description, a protein name and a
' data string. These are followed by three motif slots and one post-motif slot, each with a start,
' motif text and score. The first three slots also carry gap and gap-score columns, and the row
' ends with a total score and rank. The columns only set types, lengths and defaults; filling and
' scoring happen elsewhere.
Namespace DataTables
    Public Class Motif
        Inherits System.Data.DataTable

        Public Sub New()
            Dim dc As System.Data.DataColumn
            dc = New System.Data.DataColumn("ID", Type.GetType("System.Int32"))
            ' The default seed is 0 with step 1, so added rows get IDs 0, 1, 2 and so on unless an
            ' ID is set explicitly.
            dc.AutoIncrement = True
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("FLAGGED", Type.GetType("System.Boolean"))
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("DESCRIPTION", Type.GetType("System.String"))
            ' MaxLength is enforced on assignment, and a longer string raises an ArgumentException
            ' instead of being cut.
            dc.MaxLength = 4000
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("PROTEIN_NAME", Type.GetType("System.String"))
            dc.MaxLength = 4000
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("DATA", Type.GetType("System.String"))
            dc.MaxLength = 20000
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("MOTIF_1_START", Type.GetType("System.Int32"))
            ' Start columns default to -1, so a row added without a start reads -1 rather than
            ' DBNull, while score and gap columns have no default and stay DBNull.
            dc.DefaultValue = -1
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("MOTIF_1", Type.GetType("System.String"))
            dc.MaxLength = 50
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("SCORE_1", Type.GetType("System.Double"))
            Me.Columns.Add(dc)
            '######################################################################

            dc = New System.Data.DataColumn("POST_MOTIF_1_START", Type.GetType("System.Int32"))
            ' The post-motif slot repeats the start, text and score layout but has no gap columns
            ' of its own.
            dc.DefaultValue = -1
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("POST_MOTIF_1", Type.GetType("System.String"))
            dc.MaxLength = 50
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("POST_SCORE_1", Type.GetType("System.Double"))
            Me.Columns.Add(dc)
            '######################################################################

            dc = New System.Data.DataColumn("GAP_1", Type.GetType("System.Int32"))
            ' GAP_n and GAP_SCORE_n follow each numbered motif slot, including slot 3, so every
            ' numbered motif has a gap pair.
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("GAP_SCORE_1", Type.GetType("System.Double"))
            Me.Columns.Add(dc)

            ' Rows.Add with a value array maps values by column position, so inserting or
            ' reordering columns shifts every later value.
            dc = New System.Data.DataColumn("MOTIF_2_START", Type.GetType("System.Int32"))
            dc.DefaultValue = -1
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("MOTIF_2", Type.GetType("System.String"))
            dc.MaxLength = 50
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("SCORE_2", Type.GetType("System.Double"))
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("GAP_2", Type.GetType("System.Int32"))
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("GAP_SCORE_2", Type.GetType("System.Double"))
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("MOTIF_3_START", Type.GetType("System.Int32"))
            dc.DefaultValue = -1
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("MOTIF_3", Type.GetType("System.String"))
            dc.MaxLength = 50
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("SCORE_3", Type.GetType("System.Double"))
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("GAP_3", Type.GetType("System.Int32"))
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("GAP_SCORE_3", Type.GetType("System.Double"))
            Me.Columns.Add(dc)

            ' TOTAL_SCORE and RANK have no defaults and remain DBNull until code fills them.
            dc = New System.Data.DataColumn("TOTAL_SCORE", Type.GetType("System.Double"))
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("RANK", Type.GetType("System.Int32"))
            Me.Columns.Add(dc)
        End Sub

    End Class
End Namespace
