Imports LanroNor.Torretec.Finanziarie
Imports LanroNor.Torretec.Magazzini_Logistica
Imports Xunit

Public Class TorretecTests
    <Fact>
    Public Sub Prezzi_Calcola_AppliesTheDiscountsInSequence()
        ' 10 × 5 = 50, less 10% is 45, less 5% is 42.75, and 0% leaves it; the result is the same
        ' with and without 2 decimals.
        Assert.Equal(42.75D, New Prezzi().Calcola(10, 5D, 10, 5, 0, 2))
        Assert.Equal(42.75D, New Prezzi().Calcola(10, 5D, 10, 5, 0))
    End Sub

    <Fact>
    Public Sub Prezzi_Calcola_RoundsTwiceWithTheDecimalsGiven_OnceWithout()
        ' A single rounding of 2.12345 to three places gives 2.123, which is what the call without
        ' decimals expects; with 3 given, the expected value is 2.124.
        Assert.Equal(2.124D, New Prezzi().Calcola(1, 2.12345D, 0, 0, 0, 3))
        Assert.Equal(2.123D, New Prezzi().Calcola(1, 2.12345D, 0, 0, 0))
    End Sub

    <Fact>
    Public Sub Articoli_DisNew_JoinsTheTrimmedAddition()
        ' The base loses its trailing spaces, and the trimmed addition follows after one space.
        Assert.Equal("AB-100 R2", New Articoli().DisNew("AB-100   ", "  R2 "))
        ' With a blank addition the base keeps its leading spaces, loses its trailing ones and
        ' gets no separator.
        Assert.Equal("  AB-100", New Articoli().DisNew("  AB-100   ", "   "))
    End Sub
End Class
