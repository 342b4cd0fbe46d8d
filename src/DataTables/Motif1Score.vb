' A DataTable of per-position scores: a one-character CODE column, then Double columns POSITION_1
' to POSITION_30, each set to 0 by default.
Namespace DataTables
    Public Class Motif1Score
        Inherits System.Data.DataTable
        Public POSPrefix As String = "POSITION_"
        Public MaxPosition As Int32 = 30
        Public Sub New()
            Dim i As Int32
            Dim dc As System.Data.DataColumn
            dc = New System.Data.DataColumn("CODE", Type.GetType("System.String"))
            dc.MaxLength = 1
            Me.Columns.Add(dc)

            ' The field initializers run before this body, so the loop sees MaxPosition 30;
            ' changing either field later adds or renames no columns.
            For i = 1 To MaxPosition
                dc = New System.Data.DataColumn(POSPrefix & CType(i, String), Type.GetType("System.Double"))
                dc.DefaultValue = 0
                Me.Columns.Add(dc)
            Next
        End Sub

    End Class
End Namespace
