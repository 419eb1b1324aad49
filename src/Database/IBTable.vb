Namespace Database
<ComClass(IBTable.ClassId, IBTable.InterfaceId, IBTable.EventsId)> _
Public Class IBTable

    Public Const ClassId As String = "919de156-bf4a-4908-8963-e2768ee3e90c"
    Public Const InterfaceId As String = "29d76e00-2a2c-4719-b077-6a127e8081a9"
    Public Const EventsId As String = "2fc47dfc-d60b-4934-acdc-68a16e9d104a"

    Public Dati As Object()

    ''' <summary>
    ''' Any failure, not only a missing table, is caught and written to the console; the caller gets
    ''' no error.
    ''' </summary>
    Public Sub drop(ByVal ODBC_connection As System.Data.Odbc.OdbcConnection, ByVal table_name As String)
        Try
            ' creo la stringa di cancellazione del file
            Dim drop_string As String = "DROP TABLE " & table_name
            ' creare il comando sfruttando la stringa di comando e la connessione aperta
            Dim comando As New System.Data.Odbc.OdbcCommand(drop_string, ODBC_connection)
            ' cancello la tabella
            comando.ExecuteNonQuery()
            ' stampo a schermo l'esito positivo dell'operazione
            Console.WriteLine(table_name & " cancellato")
        Catch ex As Exception
            ' mi limito solo a notificare l'assenza della tabella
            Console.WriteLine(table_name & " non presente: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike drop, there is no Try here: errors reach the caller.
    ''' </summary>
    Public Sub empty(ByVal ODBC_connection As System.Data.Odbc.OdbcConnection, ByVal table_name As String)

        Dim empty_string As String = ""
        empty_string = "DELETE FROM " & table_name
        Dim comando As New System.Data.Odbc.OdbcCommand(empty_string, ODBC_connection)
        ' svuoto la tabella cancellandone i record
        comando.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Any failure returns False, including a closed connection or a bad name, not only a missing
    ''' table.
    ''' </summary>
    Public Function exists(ByVal ODBC_connection As System.Data.Odbc.OdbcConnection, ByVal table_name As String) As Boolean

        Try
            ' creo la stringa di interrogazione della tabella
            Dim exist_string As String = ""
            ' The count is never read; the statement only has to run without error.
            exist_string = "SELECT count(*) FROM " & table_name
            ' creare il comando sfruttando la stringa di comando e la connessione aperta
            Dim comando As New System.Data.Odbc.OdbcCommand(exist_string, ODBC_connection)
            ' se la tabella non esiste viene generato un eccezione, se esiste il comando
            ' viene eseguito correttamente
            comando.ExecuteNonQuery()
            Console.WriteLine(table_name & " già creato")
            ' se tutto va bene ritorno ad indicare che la tabella esiste
            Return True
        Catch ex As Exception
            ' se c'è un eccezione ritorno che la tabella non esiste
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Paths are joined as written, so both folders need a trailing backslash: "C:\a\" with "CLI"
    ''' gives "C:\a\CLI.key".
    ''' </summary>
    Public Function populateWithKeyFile(ByVal table_name As String, ByVal source_path As String, ByVal destination_path As String) As Boolean
        ' costruisco il percorso reale della tabella .key
        source_path = source_path & table_name & ".key"
        destination_path = destination_path & table_name & ".key"
        ' Returns True even when the source file is missing and nothing is copied; an existing
        ' destination file is overwritten.
        Try
            'Se il file sorgente di copia esiste procedo con la copia
            If IO.File.Exists(source_path) Then
                'copio la tabella .key nella locazione di destinazione SOVRASCRIVENDO se ho un omonimo
                IO.File.Copy(source_path, destination_path, True)
            End If
        Catch ex As Exception
            'se c'è una eccezione faccio fallire la procedura di copia
            Return False
        End Try
        'ritorno il successo della copia
        Return True
    End Function

End Class
End Namespace
