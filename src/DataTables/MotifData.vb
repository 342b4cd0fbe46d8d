Namespace DataTables
''' <summary>
''' In-memory table with the same column names that MData reads and writes for MOTIF_DATA. The
''' constructor only defines the columns, so the table starts with no rows.
''' </summary>
Public Class MotifData
    Inherits Data.DataTable
    Public Sub New()
        MyBase.New()

        Dim dcID As New Data.DataColumn("ID", Type.GetType("System.Int32"))
        ' AutoIncrement uses the DataColumn defaults of seed 0 and step 1, so rows added without
        ' an ID get 0, 1, 2 and so on.
        dcID.AutoIncrement = True

        Columns.Add(dcID)

        Dim dcFlagged As New Data.DataColumn("FLAGGED", Type.GetType("System.Boolean"))

        Columns.Add(dcFlagged)

        Dim dcDescription As New Data.DataColumn("DESCRIPTION", Type.GetType("System.String"))
        ' DataColumn enforces MaxLength when a value is set, so a longer string assigned to this
        ' column raises an ArgumentException.
        dcDescription.MaxLength = 4000

        Columns.Add(dcDescription)

        Dim dcProteinName As New Data.DataColumn("PROTEIN_NAME", Type.GetType("System.String"))
        dcProteinName.MaxLength = 4000

        Columns.Add(dcProteinName)

        Dim dcData As New Data.DataColumn("DATA", Type.GetType("System.String"))
        dcData.MaxLength = 20000

        Columns.Add(dcData)
    End Sub
End Class
End Namespace
