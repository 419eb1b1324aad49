' Runs SQL over an ODBC connection owned by the caller. It either reads one field from the first
' result row or fills a DataTable, trims the chosen text columns and can append a placeholder row.
' getFieldValue needs the connection already open, and neither method closes it.
Namespace Database
<ComClass(IBQuery.ClassId, IBQuery.InterfaceId, IBQuery.EventsId)> _
Public Class IBQuery

    Public Const ClassId As String = "7bed534f-bd5f-417c-9282-a46e5f3ca2d7"
    Public Const InterfaceId As String = "2c2dcc3f-f3ec-4327-82f6-df15b29ad818"
    Public Const EventsId As String = "5a680676-dc1d-4351-b168-e7ef795a4fe8"

    Public IBquery As Object()

    Public Function getFieldValue(ByVal ODBC_connection As System.Data.Odbc.OdbcConnection, ByVal query_sql As String, ByVal field As String) As Object

        ' creare un comando 
        Using query_comand As New System.Data.Odbc.OdbcCommand(query_sql, ODBC_connection)
        ' eseguirlo
        Using reader As System.Data.Odbc.OdbcDataReader = query_comand.ExecuteReader()
        ' leggere i valori
        If reader.Read Then
            ' Only the first row is read. GetOrdinal throws if the field is not a column of the
            ' result.
            Return reader.GetValue(reader.GetOrdinal(field))
        Else
            ' An empty result gives Nothing, which is distinct from a DBNull field value.
            Return Nothing
        End If
        End Using
        End Using
    End Function

    Public Function getDataTable(ByVal ODBC_connection As System.Data.Odbc.OdbcConnection, ByVal query_sql As String, ByVal table_name As String, ByVal fields_to_format() As String, Optional ByVal with_blank_row As Boolean = True, Optional ByVal blank_row_value As Object = "-1", Optional ByVal blank_row_text As String = "-") As DataTable
        Dim DSet As New DataSet
        Dim records_table As DataTable

        ' creo il DataAdapeter
        Dim DAdapt As New System.Data.Odbc.OdbcDataAdapter(query_sql, ODBC_connection)
        ' riempio il dataset tramite il data adapter dal file fisico
        DAdapt.Fill(DSet, table_name)
        ' creo la DataTable di lavoro dal DataSet ottenuto
        records_table = DSet.Tables(table_name)

        ' Eseguo il TRIM sui campi da formattare
        For Each record As DataRow In records_table.Rows
            For Each format_field In fields_to_format
                ' DBNull cells are left untouched. A name missing from the table makes the row
                ' indexer throw.
                If Not IsDBNull(record(format_field)) Then record(format_field) = Trim(record(format_field))
            Next
        Next

        ' The two values fill the first two columns in order; with the defaults they are "-1" and
        ' "-". The row is added after trimming, so it is never trimmed.
        If with_blank_row Then
            'aggiungo la riga vuota
            records_table.Rows.Add(blank_row_value, blank_row_text)
        End If

        Return records_table

    End Function
End Class
End Namespace
