' Multiplies quantity by price, applies up to three cascading percentage discounts, and rounds the
' Decimal result half away from zero.
Namespace Torretec.Finanziarie

    Public Class Prezzi
        Public Function Calcola(dQt As Double, cPz As Decimal, sS1 As Single, sS2 As Single, sS3 As Single, iNumDec As Integer) As Decimal
            ' Rounds to four decimals first, then to iNumDec.
            Return Decimal.Round(Decimal.Round(CalcolaI(dQt, cPz, sS1, sS2, sS3), 4, MidpointRounding.AwayFromZero), iNumDec, MidpointRounding.AwayFromZero)
        End Function

        Public Function Calcola(dQt As Double, cPz As Decimal, sS1 As Single, sS2 As Single, sS3 As Single) As Decimal
            Return Decimal.Round(CalcolaI(dQt, cPz, sS1, sS2, sS3), 3, MidpointRounding.AwayFromZero)
        End Function

        Private Function CalcolaI(dQt As Double, cPz As Decimal, sS1 As Single, sS2 As Single, sS3 As Single) As Decimal
            Dim dImp As Double = dQt * Convert.ToDouble(cPz)

            ' Discounts compound: 10×20=200, 10% gives 180, then 5% gives 171, not 170.
            If sS1 <> 0 And dImp <> 0 Then dImp = dImp - (dImp / 100 * sS1)
            If sS2 <> 0 And dImp <> 0 Then dImp = dImp - (dImp / 100 * sS2)
            If sS3 <> 0 And dImp <> 0 Then dImp = dImp - (dImp / 100 * sS3)

            ' Discount math runs in Double; only the final value becomes Decimal.
            Return New Decimal(dImp)

        End Function

    End Class

End Namespace
