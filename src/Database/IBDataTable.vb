Namespace Database
Public Class IBDataTable

    ''' <summary>
    ''' Returns a one-column table with each distinct value of sFieldName in ascending order.
    ''' Sorting puts duplicates next to each other, so comparing with the previous value is enough.
    ''' </summary>
    Public Shared Function SelectDistinct(ByVal sTableName As String, ByVal SourceTable As DataTable, ByVal sFieldName As String) As DataTable
        Dim Table As New DataTable(sTableName)
        Table.Columns.Add(sFieldName, SourceTable.Columns(sFieldName).DataType)

        Dim last As Object = Nothing
        For Each row As DataRow In SourceTable.Select("", sFieldName)
            ' last is Nothing only before the first row, so the first value is always added.
            If last Is Nothing Or Not (ColumnEqual(row(sFieldName), last)) Then
                last = row(sFieldName)
                Table.Rows.Add(New Object() {last})
            End If
        Next

        Return Table
    End Function

    Public Shared Function ColumnEqual(ByVal A As Object, ByVal B As Object) As Boolean

        ' Compares two values to see if they are equal. Also compares DBNULL.Value.
        ' Note: If your DataTable contains object fields, you must extend this
        ' function to handle them in a meaningful way if you intend to group on them.

        If IsDBNull(A) Or IsDBNull(B) Then Return IsDBNull(A) And IsDBNull(B)
        If A = Nothing And B = Nothing Then
            ' shortcut (and don't forget object is DBNull.Value ... )
            Return True
        ElseIf A = Nothing Or B = Nothing Then
            ' only one is nothing
            Return False
        Else
            ' Equals compares boxed numbers and strings by value, not by reference.
            Return A.Equals(B)
        End If

    End Function
End Class
End Namespace
