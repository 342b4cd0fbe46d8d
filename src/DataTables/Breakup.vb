' A DataTable with two Int32 columns, START_ID and END_ID, each set to 0 on any row added without
' a value for it.
Namespace DataTables
    Public Class Breakup
        Inherits System.Data.DataTable
        Public Sub New()
            Dim dc As System.Data.DataColumn
            dc = New System.Data.DataColumn("START_ID", Type.GetType("System.Int32"))
            dc.DefaultValue = 0
            Me.Columns.Add(dc)

            dc = New System.Data.DataColumn("END_ID", Type.GetType("System.Int32"))
            dc.DefaultValue = 0
            Me.Columns.Add(dc)
        End Sub

    End Class
End Namespace
