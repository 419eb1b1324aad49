Imports System.Data.Odbc
Imports System.IO
Imports LanroNor.Database
Imports Xunit

''' <summary>
''' Each test gets a new SQLite database through the SQLite3 ODBC driver, holding three clients with
''' padded names and one null city. Dispose closes the connection after each test.
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    Private ReadOnly folder As String = TestFiles.NewFolder
    ' StepAPI reads the rows one at a time, as a server cursor does: a reader left open keeps its table busy.
    Private ReadOnly connection As New OdbcConnection("Driver=SQLite3;StepAPI=1;Database=" & Path.Combine(TestFiles.NewFolder, "gestionale.db"))

    Public Sub New()
        ' The connection is opened here because Execute and every test share it.
        connection.Open()
        Execute("CREATE TABLE CLIENTI (CODICE INTEGER, NOME TEXT, CITTA TEXT)")
        ' The padded values ("Rossi   ", "  Roma ") and the DBNull city of client 2 are what the
        ' trimming and null tests check.
        For Each cliente In {New Object() {1, "Rossi   ", "  Roma "}, New Object() {2, "Bianchi ", DBNull.Value}, New Object() {3, "Verdi", "Roma"}}
            Execute("INSERT INTO CLIENTI (CODICE, NOME, CITTA) VALUES (?, ?, ?)", cliente)
        Next
    End Sub

    Private Sub Execute(sql As String, ParamArray values() As Object)
        Using command As New OdbcCommand(sql, connection)
            For Each value In values
                ' ODBC binds parameters by position, so the name given here is not used and the
                ' values fill the ? marks in the order they are added.
                command.Parameters.AddWithValue("?", value)
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        connection.Dispose()
    End Sub

    <Fact>
    Public Sub GetFieldValue_FirstRowsValue_OrNothingWithoutRows()
        Dim query As New IBQuery()

        ' Only the first row counts: CODICE > 1, ordered by CODICE, gives Bianchi (2) before Verdi
        ' (3), and the value keeps its trailing space.
        Assert.Equal("Bianchi ", query.getFieldValue(connection, "SELECT NOME FROM CLIENTI WHERE CODICE > 1 ORDER BY CODICE", "NOME"))
        ' A null column comes back as DBNull.Value; Nothing is kept for a query that returns no
        ' rows.
        Assert.Equal(DBNull.Value, query.getFieldValue(connection, "SELECT CITTA FROM CLIENTI WHERE CODICE = 2", "CITTA"))
        Assert.Null(query.getFieldValue(connection, "SELECT NOME FROM CLIENTI WHERE CODICE = 9", "NOME"))
        ' Dropping the table right after the queries checks that they left no reader open on
        ' CLIENTI.
        Call New IBTable().drop(connection, "CLIENTI")
        Assert.False(New IBTable().exists(connection, "CLIENTI"))
    End Sub

    <Fact>
    Public Sub GetDataTable_TrimsTheFieldsAndAddsTheBlankRow()
        ' Only NOME is in the trim list, so "Rossi   " becomes "Rossi" while CITTA keeps "  Roma
        ' ".
        Dim table As DataTable = New IBQuery().getDataTable(connection, "SELECT CODICE, NOME, CITTA FROM CLIENTI ORDER BY CODICE", "CLIENTI", {"NOME"})

        ' By default a fourth row is added, with "-" in the text field.
        Assert.Equal({"Rossi", "Bianchi", "Verdi", "-"}, table.Rows.Cast(Of DataRow).Select(Function(row) row("NOME")))
        Assert.Equal("  Roma ", table.Rows(0)("CITTA"))
        ' The CODICE of the added row is -1, and the column is Int64 through this driver, so the
        ' test compares it with a Long.
        Assert.Equal(-1L, table.Rows(3)("CODICE"))
    End Sub

    <Fact>
    Public Sub GetDataTable_WithoutTheBlankRow_KeepsNulls()
        ' Passing False leaves out the added row. Trimming CITTA turns "  Roma " into "Roma", and
        ' row 2's DBNull stays DBNull.
        Dim table As DataTable = New IBQuery().getDataTable(connection, "SELECT NOME, CITTA FROM CLIENTI ORDER BY CODICE", "CLIENTI", {"NOME", "CITTA"}, False)

        Assert.Equal({"Roma", DBNull.Value, "Roma"}, table.Rows.Cast(Of DataRow).Select(Function(row) row("CITTA")))
    End Sub

    <Fact>
    Public Sub ExistsEmptyDrop()
        Dim tables As New IBTable()

        Assert.True(tables.exists(connection, "CLIENTI"))
        Assert.False(tables.exists(connection, "FORNITORI"))
        tables.empty(connection, "CLIENTI")
        ' empty removes the rows but keeps the table, so count(*) still works and gives 0 as a
        ' Long.
        Assert.Equal(0L, New IBQuery().getFieldValue(connection, "SELECT count(*) AS N FROM CLIENTI", "N"))
        tables.drop(connection, "CLIENTI")
        Assert.False(tables.exists(connection, "CLIENTI"))
        ' Dropping a table that does not exist is silent, while emptying one lets the
        ' OdbcException through.
        tables.drop(connection, "FORNITORI")
        Assert.Throws(Of OdbcException)(Sub() tables.empty(connection, "FORNITORI"))
    End Sub

    <Fact>
    Public Sub PopulateWithKeyFile_CopiesTheKeyFile_OrNothingWithoutOne()
        ' The trailing slash lets the test join folder and file name by plain concatenation, as in
        ' "dati/CLIENTI.key".
        Dim source As String = Path.Combine(folder, "dati") & "/"
        Dim destination As String = Path.Combine(folder, "copia") & "/"
        Directory.CreateDirectory(source)
        Directory.CreateDirectory(destination)
        File.WriteAllText(source & "CLIENTI.key", "chiave")
        File.WriteAllText(destination & "CLIENTI.key", "vecchia")

        ' The existing "vecchia" key in the destination is overwritten with "chiave".
        Assert.True(New IBTable().populateWithKeyFile("CLIENTI", source, destination))
        ' A table without a key file still gives True, and no file is created for it.
        Assert.True(New IBTable().populateWithKeyFile("ARTICOLI", source, destination))

        Assert.Equal("chiave", File.ReadAllText(destination & "CLIENTI.key"))
        Assert.False(File.Exists(destination & "ARTICOLI.key"))
        ' A destination folder that does not exist gives False.
        Assert.False(New IBTable().populateWithKeyFile("CLIENTI", source, Path.Combine(folder, "manca") & "/"))
    End Sub

    <Fact>
    Public Sub CreateForPervasive_RegistersTheSystemDSN_WithItsAttributes_OnlyWithTheDriverInstalled()
        Dim odbcIni As String = TestFiles.NewFolder
        Dim saved As String = Environment.GetEnvironmentVariable("ODBCSYSINI")
        ' unixODBC reads odbcinst.ini and odbc.ini from the folder named by ODBCSYSINI. The old
        ' value is restored in Finally so other tests see the original configuration.
        Environment.SetEnvironmentVariable("ODBCSYSINI", odbcIni)
        Try
            File.WriteAllText(Path.Combine(odbcIni, "odbcinst.ini"), "")
            File.WriteAllText(Path.Combine(odbcIni, "odbc.ini"), "")
            ' With an empty odbcinst.ini no Pervasive driver is installed, so no DSN is created.
            Assert.False(New IBDataSource().createForPervasive("BSW", "C:\BSW\DDF", "C:\BSW\DATI"))

            Dim setup As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libpervasivesetup.so")
            ' This registers a driver named "Pervasive Software ODBC-32", with Driver and Setup
            ' pointing at libpervasivesetup.so beside the test assembly.
            File.WriteAllLines(Path.Combine(odbcIni, "odbcinst.ini"), {"[Pervasive Software ODBC-32]", "Driver=" & setup, "Setup=" & setup})
            Assert.True(New IBDataSource().createForPervasive("BSW", "C:\BSW\DDF", "C:\BSW\DATI"))

            ' Spaces are stripped so that "Key = Value" and "Key=Value" both match. This is why
            ' the driver name is expected without its spaces.
            Dim dsn() As String = File.ReadAllLines(Path.Combine(odbcIni, "odbc.ini")).Select(Function(line) line.Replace(" ", "")).ToArray
            Assert.Equal("[BSW]", dsn(0))
            Assert.Contains("Driver=PervasiveSoftwareODBC-32", dsn)
            Assert.Contains("DDFPATH=C:\BSW\DDF", dsn)
            Assert.Contains("DATAPATH=C:\BSW\DATI", dsn)
            Assert.Contains("NULLENABLED=NO", dsn)
            Assert.Contains("DATEFORMAT=MDY", dsn)
        Finally
            Environment.SetEnvironmentVariable("ODBCSYSINI", saved)
        End Try
    End Sub

    <Fact>
    Public Sub SelectDistinct_StringsWithNulls()
        Dim source As New DataTable()
        source.Columns.Add("CITTA", GetType(String))
        For Each citta In {"Roma", Nothing, "Milano", "Roma", Nothing, ""}
            source.Rows.Add(If(citta, CObj(DBNull.Value)))
        Next

        ' The input Roma, null, Milano, Roma, null, "" gives DBNull, "", Milano, Roma: duplicates
        ' collapse, null sorts first and the empty string comes next.
        Dim distinct As DataTable = IBDataTable.SelectDistinct("CITTA", source, "CITTA")

        Assert.Equal({DBNull.Value, "", "Milano", "Roma"}, distinct.Rows.Cast(Of DataRow).Select(Function(row) row(0)))
    End Sub

    <Fact>
    Public Sub SelectDistinct_NumbersWithZero()
        Dim source As New DataTable()
        source.Columns.Add("QTA", GetType(Integer))
        For Each qta In {5, 0, 2, 0, 5}
            source.Rows.Add(qta)
        Next

        ' The input 5, 0, 2, 0, 5 gives 0, 2, 5: zero is kept as an ordinary value, and the
        ' numbers sort by value.
        Assert.Equal({0, 2, 5}, IBDataTable.SelectDistinct("QTA", source, "QTA").Rows.Cast(Of DataRow).Select(Function(row) CInt(row(0))))
    End Sub
End Class
