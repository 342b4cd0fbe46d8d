Public Class DataSetHelper
    ' Column-compare routine straight from MSDN documentation:
    Private Shared Function ColumnEqual(ByVal A As Object, ByVal B As Object) As Boolean
        ' Compares two values to see if they are equal. Also compares DBNULL.Value.
        ' Note: If your DataTable contains object fields, you then should 
        ' make sure that all of them implement IComparable.

        If A Is DBNull.Value And B Is DBNull.Value Then  ' both are DBNull.Value
            Return True
        End If
        If A Is DBNull.Value Or B Is DBNull.Value Then
            Return False    ' only one is DBNull.Value 
        End If

        Return (A = B)  ' value type Or an Object that implements IComparable.
    End Function

    Public Shared Function SelectDistinct(ByVal SourceTable As DataTable, _
        ByVal FieldName As String, Optional ByVal Filter As String = "") As DataTable
        Dim dt As New DataTable
        ' Add Columns to DataTable
        dt.Columns.Add(FieldName, SourceTable.Columns(FieldName).DataType)
        '
        Dim LastRow As Object
        ' Select sorts on FieldName, so equal values sit next to each other and comparing with
        ' the last kept value removes duplicates.
        For Each dr As DataRow In SourceTable.Select(Filter, FieldName)
            ' LastRow is Nothing only before the first row; a DBNull value is kept once like
            ' any other.
            If (LastRow Is Nothing) OrElse _
                        (Not (ColumnEqual(LastRow, dr(FieldName)))) Then
                LastRow = dr(FieldName)
                dt.Rows.Add(New Object() {LastRow})
            End If
        Next
        Return dt
    End Function
    Public Shared Function SelectDistinctNumeric(ByVal SourceTable As DataTable, _
            ByVal FieldName As String, Optional ByVal Filter As String = "") As DataTable
        Dim dt As New DataTable
        ' Add Columns to DataTable
        dt.Columns.Add(FieldName, Type.GetType("System.Double"))
        ' The first column holds the value as Double, while ACTUAL_VALUE keeps it in the
        ' source column's own type.
        dt.Columns.Add("ACTUAL_VALUE", SourceTable.Columns(FieldName).DataType)
        '
        Dim LastRow As Object
        For Each dr As DataRow In SourceTable.Select(Filter, FieldName)
            If (LastRow Is Nothing) OrElse _
                        (Not (ColumnEqual(LastRow, dr(FieldName)))) Then

                ' Non-numeric values are skipped and leave LastRow as it was. For example,
                ' sorted "1", "1", "2", "abc" gives rows 1 and 2.
                If IsNumeric(dr(FieldName)) Then
                    LastRow = dr(FieldName)
                    dt.Rows.Add(New Object() {LastRow, dr(FieldName)})
                End If
            End If
        Next
        Return dt
    End Function
  
End Class
