Imports System.IO
Imports LanroNor.Torretec.Utility
Imports Xunit

Public Class IniTests
    Private ReadOnly folder As String = TestFiles.NewFolder

    <Fact>
    Public Sub Ges_INI_WritesAValueAndReadsItBack()
        Dim ini As String = folder & "\conf.ini"
        Dim gestione As New Gestione_File_Ini()

        ' Passing a value writes it and returns it. The third call overwrites Percorso with
        ' D:\Dati.
        Assert.Equal("C:\Dati", gestione.Ges_INI("Percorso", "C:\Dati", ini, "Archivi"))
        Assert.Equal("LPT1", gestione.Ges_INI("Stampante", "LPT1", ini, "Archivi"))
        Assert.Equal("D:\Dati", gestione.Ges_INI("Percorso", "D:\Dati", ini, "Archivi"))

        ' An empty value reads instead of writing, so the D:\Dati written before comes back.
        Assert.Equal("D:\Dati", gestione.Ges_INI("Percorso", "", ini, "Archivi"))
        ' Leaving the value out also reads.
        Assert.Equal("LPT1", gestione.Ges_INI("Stampante", sFile:=ini, sGruppo:="Archivi"))
        ' The file keeps one [Archivi] section with the keys in the order first written, and the
        ' overwritten Percorso stays in its place.
        Assert.Equal({"[Archivi]", "Percorso=D:\Dati", "Stampante=LPT1"}, File.ReadAllLines(Path.Combine(folder, "conf.ini")))
    End Sub

    <Fact>
    Public Sub Ges_INI_DefaultGroupIsBSW()
        Dim ini As String = Path.Combine(folder, "conf.ini")

        ' Without a group, the key goes under [BSW].
        Call New Gestione_File_Ini().Ges_INI("Ditta", "01", ini)

        Assert.Equal({"[BSW]", "Ditta=01"}, File.ReadAllLines(ini))
    End Sub

    <Fact>
    Public Sub Ges_INI_WithoutAFileReadsUSERPROFILE_WINDOWS_BSW_INI()
        Directory.CreateDirectory(Path.Combine(folder, "WINDOWS"))
        ' Ditta appears in two sections, and only the [BSW] one counts. Its " 07 " value, with
        ' spaces around key and value, is read as "07".
        File.WriteAllLines(Path.Combine(folder, "WINDOWS", "BSW.INI"), {"[Altro]", "Ditta=99", "[BSW]", "Ditta = 07 "})
        Dim userProfile As String = Environment.GetEnvironmentVariable("USERPROFILE")
        ' USERPROFILE is pointed at the test folder and restored in Finally.
        Environment.SetEnvironmentVariable("USERPROFILE", folder)
        Try
            Assert.Equal("07", New Gestione_File_Ini().Ges_INI("Ditta"))
        Finally
            Environment.SetEnvironmentVariable("USERPROFILE", userProfile)
        End Try
    End Sub

    <Fact>
    Public Sub Ges_INI_MissingKeyGivesTheDefaultTrimmed()
        Dim ini As String = Path.Combine(folder, "conf.ini")
        File.WriteAllLines(ini, {"[BSW]", "Ditta=01"})

        ' A missing key returns the default trimmed: "  nessuna " gives "nessuna".
        Assert.Equal("nessuna", New Gestione_File_Ini().Ges_INI("Anno", sFile:=ini, vbDefault:="  nessuna "))
        ' A missing file with no default gives an empty string.
        Assert.Equal("", New Gestione_File_Ini().Ges_INI("Ditta", sFile:=Path.Combine(folder, "missing.ini")))
    End Sub

    <Fact>
    Public Sub Ges_INI_ValueLongerThanTheBufferComesBackCut()
        Dim ini As String = Path.Combine(folder, "conf.ini")
        File.WriteAllLines(ini, {"[BSW]", "Note=" & New String("x"c, 300)})

        ' A 300-character value comes back as its first 254 characters.
        Assert.Equal(New String("x"c, 254), New Gestione_File_Ini().Ges_INI("Note", sFile:=ini))
    End Sub
End Class
