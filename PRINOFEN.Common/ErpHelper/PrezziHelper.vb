' Computes a line total from quantity and price, applying up to three cascading percentage
' discounts and then rounding. The shorter overloads funnel into the seven-argument one, passing
' zero discounts or a quantity of one. NumeriHelper does all percentage and rounding work.
Namespace ErpHelper
Public Class PrezziHelper

    Public Shared Function CalcolaPrezzo(quantita As Decimal, prezzo As Decimal, numeroDecimali As Integer, abilitaRetrocompatibilitaVb6 As Boolean) As Decimal
        Return CalcolaPrezzoScontato(quantita, prezzo, 0, 0, 0, numeroDecimali, abilitaRetrocompatibilitaVb6)
    End Function

    Public Shared Function CalcolaPrezzoScontato(prezzo As Decimal, sconto1 As Decimal, sconto2 As Decimal, sconto3 As Decimal, numeroDecimali As Integer, abilitaRetrocompatibilitaVb6 As Boolean) As Decimal
        Return CalcolaPrezzoScontato(1, prezzo, sconto1, sconto2, sconto3, numeroDecimali, abilitaRetrocompatibilitaVb6)
    End Function

    Public Shared Function CalcolaPrezzoScontato(quantita As Decimal, prezzo As Decimal, sconto1 As Decimal, sconto2 As Decimal, sconto3 As Decimal, numeroDecimali As Integer, abilitaRetrocompatibilitaVb6 As Boolean) As Decimal
        Dim totaleRigo As Decimal = quantita * prezzo
        ' Each discount applies to the already-discounted total: 100 with 10 then 10 gives 90,
        ' then 81, not 80.
        If (sconto1 <> 0 And totaleRigo <> 0) Then
            totaleRigo -= NumeriHelper.CalcolaPercentualeImporto(totaleRigo, sconto1)
        End If
        If (sconto2 <> 0 And totaleRigo <> 0) Then
            totaleRigo -= NumeriHelper.CalcolaPercentualeImporto(totaleRigo, sconto2)
        End If
        If (sconto3 <> 0 And totaleRigo <> 0) Then
            totaleRigo -= NumeriHelper.CalcolaPercentualeImporto(totaleRigo, sconto3)
        End If
        ' The flag adds a prior 4-decimal rounding, which can change the final rounded result.
        If (abilitaRetrocompatibilitaVb6) Then
            totaleRigo = NumeriHelper.Arrotonda(totaleRigo, 4)
        End If
        totaleRigo = NumeriHelper.Arrotonda(totaleRigo, numeroDecimali)
        Return totaleRigo
    End Function

End Class
End Namespace
