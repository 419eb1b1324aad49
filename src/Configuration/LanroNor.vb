Namespace Configuration
Public Class PercorsiSalvataggio
    Class Torretec
        Dim Percorso As String = ""
        Enum enApplicazione
            Tarature = 0
            UfficioTecnico = 1
        End Enum

        ''' <summary>
        ''' Returns the application folder under My Documents, ending in a backslash, and creates it
        ''' if it is missing.
        ''' </summary>
        Public Function PercorsoSalvataggio(ByVal app As enApplicazione) As String
            ' Percorso is a field, so a value outside the enum keeps the previous call's path, or
            ' "" on the first call.
            Select Case app
                Case enApplicazione.Tarature : Percorso = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\Torretec\Tarature\"
                Case enApplicazione.UfficioTecnico : Percorso = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\Torretec\UffTecnico\"
            End Select
            Try
                ' An empty path skips creation, so CreateDirectory is never called with "".
                If Not Percorso = "" Then
                    If Not System.IO.Directory.Exists(Percorso) Then
                        System.IO.Directory.CreateDirectory(Percorso)
                    End If
                End If
            Catch ex As Exception
                ' Throw rethrows with the stack intact, so callers see the IO or permission error
                ' itself.
                Throw
            End Try

            Return Percorso
        End Function

    End Class

    Class GesCoop
        Dim Percorso As String = ""
        Enum enApplicazione
            App1 = 0
            App2 = 1
        End Enum

        ''' <summary>
        ''' Both enum values give the same folder, so App1 and App2 share their files.
        ''' </summary>
        Public Function PercorsoSalvataggio(ByVal app As enApplicazione) As String
            Select Case app
                Case enApplicazione.App1 : Percorso = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\GesCoop\"
                Case enApplicazione.App2 : Percorso = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\GesCoop\"
            End Select
            Try
                If Not Percorso = "" Then
                    If Not System.IO.Directory.Exists(Percorso) Then
                        System.IO.Directory.CreateDirectory(Percorso)
                    End If
                End If
            Catch ex As Exception
                Throw
            End Try

            Return Percorso
        End Function

    End Class

End Class


''' <summary>
''' ComClass exposes the class to COM under these fixed GUIDs; changing them breaks clients already
''' registered against them.
''' </summary>
<ComClass(IBXMLReader.ClassId, IBXMLReader.InterfaceId, IBXMLReader.EventsId)> _
Public Class IBXMLReader

    Public Const ClassId As String = "5c2b9ff5-614c-4811-bd35-0ee6ebab93a9"
    Public Const InterfaceId As String = "001082f8-7c99-4f9d-bae9-ce63fac49c61"
    Public Const EventsId As String = "619180b9-514d-4fd8-8eb5-88611e277fad"

    Public Dati As Object()

    ''' <summary>
    ''' Reads only the first row of the table; returns Nothing when the table is missing, has no
    ''' rows or lacks the field.
    ''' </summary>
    Public Function readValue(ByVal XML_path As String, ByVal table As String, ByVal field As String) As Object

        Dim returnValue As Object

        Dim DSet As New DataSet
        ' carico il file XML
        DSet.ReadXml(XML_path)
        ' controllo l'esistenza della tabella e ne controllo il numero di campi
        If DSet.Tables.IndexOf(table) >= 0 Then
            If (DSet.Tables(table).Rows.Count > 0) Then
                ' controllo l'esistenza del campo passato
                If (DSet.Tables(table).Columns.IndexOf(field) >= 0) Then
                    ' An empty cell comes back as DBNull.Value, not Nothing.
                    returnValue = DSet.Tables(table).Rows(0)(field)
                Else
                    returnValue = Nothing
                End If
            Else
                returnValue = Nothing
            End If
        Else
            returnValue = Nothing
        End If
        ' ritorno il valore del campo passato
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing file, a missing table or a table with no rows; with
    ''' create_XML_file set, a missing file is written as an empty dataset so later ReadXml calls
    ''' find it.
    ''' </summary>
    Public Function readTable(ByVal XML_path As String, ByVal table As String, ByVal create_XML_file As Boolean) As DataTable

        Dim returnDataTable As DataTable
        Dim DSet As New DataSet

        'verifico che il file XML passato esista
        If IO.File.Exists(XML_path) Then
            ' carico il file XML
            DSet.ReadXml(XML_path)
            ' controllo l'esistenza della tabella e ne controllo il numero di campi
            If DSet.Tables.IndexOf(table) >= 0 Then
                If (DSet.Tables(table).Rows.Count > 0) Then
                    'tabella trovata ed ha più di zero record
                    returnDataTable = DSet.Tables(table)
                Else
                    'tabella trovata ma non ha record
                    returnDataTable = Nothing
                End If
            Else
                ' tabella non trovata
                returnDataTable = Nothing
            End If
        Else
            'il file XML non esiste, lo creo se me lo viene richiesto
            If create_XML_file Then
                'creo un file XML
                DSet.WriteXml(XML_path)
            End If
            ' Nothing is returned even when the file has just been created.
            returnDataTable = Nothing
        End If
        ' ritorno la tabella richiesta
        Return returnDataTable
    End Function

    ''' <summary>
    ''' Replaces one table in the file and keeps the others; the file must already exist because
    ''' ReadXml runs first.
    ''' </summary>
    Public Sub writeTable(ByVal XML_path As String, ByVal table As String, ByVal data_table As DataTable)
        ' creare un nuovo dataset e apro il file XML corrente
        Dim DSet As New DataSet
        DSet.ReadXml(XML_path)
        ' cancellare eventuale tabella già presente nel dataset
        Dim table_index As Integer = DSet.Tables.IndexOf(table)
        ' A copy is added because a DataTable belongs to one DataSet only. The copy keeps
        ' data_table's own TableName, so if it differs from table the old table is removed and the
        ' new one is saved under the other name.
        If table_index >= 0 Then DSet.Tables.RemoveAt(table_index)
        ' aggiungere al dataset la tabella di cui fare il salvataggio
        DSet.Tables.Add(data_table.Copy)
        ' salvare il dataset in XML nello stesso file
        DSet.WriteXml(XML_path)

    End Sub
End Class
End Namespace
