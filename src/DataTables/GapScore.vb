' A DataTable pairing an Int32 GAP with a Double SCORE. SCORE is set to 0 when no value is given,
' but GAP has no default and stays DBNull until set.
Namespace DataTables
    Public Class GapScore
        Inherits System.Data.DataTable
        Public Sub New()
            Dim dc As System.Data.DataColumn
            dc = New System.Data.DataColumn("GAP", Type.GetType("System.Int32"))
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("SCORE", Type.GetType("System.Double"))
            dc.DefaultValue = 0
            Me.Columns.Add(dc)

        End Sub
    End Class
End Namespace
