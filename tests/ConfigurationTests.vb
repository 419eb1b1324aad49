Imports System.IO
Imports LanroNor.Configuration
Imports Xunit

''' <summary>
''' xUnit builds a new instance of this class for every test, so this initializer runs again before
''' each one.
''' </summary>
Public Class ConfigurationTests
    Private ReadOnly folder As String = TestFiles.NewFolder

    <Fact>
    Public Sub PercorsiSalvataggio_CreateTheApplicationFolderUnderMyDocuments()
        Dim documents As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        Dim tarature As String = New PercorsiSalvataggio.Torretec().PercorsoSalvataggio(PercorsiSalvataggio.Torretec.enApplicazione.Tarature)
        Dim gesCoop As String = New PercorsiSalvataggio.GesCoop().PercorsoSalvataggio(PercorsiSalvataggio.GesCoop.enApplicazione.App2)

        ' The expected paths are built by appending backslash-separated parts to MyDocuments, so
        ' the result must match this exact text, including the trailing backslash.
        Assert.Equal(documents & "\Torretec\Tarature\", tarature)
        Assert.Equal(documents & "\GesCoop\", gesCoop)
        ' Asserting that the folders exist means PercorsoSalvataggio must create them, not only
        ' return their names.
        Assert.True(Directory.Exists(tarature))
        Assert.True(Directory.Exists(gesCoop))
    End Sub

    <Fact>
    Public Sub PercorsiSalvataggio_ValueOutsideTheEnumKeepsThePreviousPath()
        Dim percorsi As New PercorsiSalvataggio.Torretec()

        ' On a new instance, a value outside the enum gives an empty string. After UfficioTecnico
        ' has been asked for, the same value 9 returns that path. So the instance keeps its last
        ' path, and an unknown value leaves it unchanged.
        Assert.Equal("", percorsi.PercorsoSalvataggio(CType(9, PercorsiSalvataggio.Torretec.enApplicazione)))
        Dim ufficio As String = percorsi.PercorsoSalvataggio(PercorsiSalvataggio.Torretec.enApplicazione.UfficioTecnico)
        Assert.EndsWith("\Torretec\UffTecnico\", ufficio)
        Assert.Equal(ufficio, percorsi.PercorsoSalvataggio(CType(9, PercorsiSalvataggio.Torretec.enApplicazione)))
    End Sub

    <Fact>
    Public Sub IBXMLReader_WritesATableAndReadsItBack()
        Dim xml As String = Path.Combine(folder, "settings.xml")
        Dim reader As New IBXMLReader()
        ' Asking with create set to True on a file that does not exist still returns Nothing,
        ' because the new file has no Stampanti table yet.
        Assert.Null(reader.readTable(xml, "Stampanti", True))
        Dim table As New DataTable("Stampanti")
        table.Columns.Add("Nome")
        table.Columns.Add("Porta")
        table.Rows.Add("Ufficio", "LPT1")
        table.Rows.Add("Magazzino", "LPT2")

        reader.writeTable(xml, "Stampanti", table)

        ' Rows come back in the order they were written.
        Assert.Equal({"Ufficio", "Magazzino"}, reader.readTable(xml, "Stampanti", False).Rows.Cast(Of DataRow).Select(Function(row) row("Nome")))
        ' readValue gives the column of the first row only: "LPT1" from Ufficio, never "LPT2".
        Assert.Equal("LPT1", reader.readValue(xml, "Stampanti", "Porta"))
        ' An unknown column and an unknown table both give Nothing rather than an exception.
        Assert.Null(reader.readValue(xml, "Stampanti", "Colore"))
        Assert.Null(reader.readValue(xml, "Utenti", "Nome"))
        Assert.Null(reader.readTable(xml, "Utenti", False))
    End Sub

    <Fact>
    Public Sub IBXMLReader_ReadTable_MissingFileIsCreatedOnlyWhenAsked()
        Dim xml As String = Path.Combine(folder, "missing.xml")

        ' The False call must come first: if the True call ran first, the file would already exist
        ' and the File.Exists check would prove nothing.
        Assert.Null(New IBXMLReader().readTable(xml, "Stampanti", False))
        Assert.False(File.Exists(xml))
        Assert.Null(New IBXMLReader().readTable(xml, "Stampanti", True))
        Assert.True(File.Exists(xml))
    End Sub

    <Fact>
    Public Sub IBXMLReader_WriteTable_ReplacesTheTableAndKeepsTheOthers()
        Dim xml As String = Path.Combine(folder, "settings.xml")
        Dim reader As New IBXMLReader()
        ' An empty table name with create set to True is used here only to make the file exist
        ' before the writes.
        reader.readTable(xml, "", True)
        Dim users As New DataTable("Utenti")
        users.Columns.Add("Nome")
        users.Rows.Add("Anna")
        reader.writeTable(xml, "Utenti", users)
        Dim printers As New DataTable("Stampanti")
        printers.Columns.Add("Nome")
        printers.Rows.Add("Ufficio")
        reader.writeTable(xml, "Stampanti", printers)
        printers.Rows(0)("Nome") = "Magazzino"

        ' Writing Stampanti a second time replaces the first copy. If it appended instead,
        ' readValue would still find "Ufficio" in the first row.
        reader.writeTable(xml, "Stampanti", printers)

        Assert.Equal("Magazzino", reader.readValue(xml, "Stampanti", "Nome"))
        Assert.Equal("Anna", reader.readValue(xml, "Utenti", "Nome"))
    End Sub
End Class
