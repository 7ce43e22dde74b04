' Gives access to currency data in two shapes. GetAll returns an SAP Currencies business object
' whose Browser is bound to every OCRN row, ordered by currency code. GetByCodiceIso looks up one
' row by ISO code and returns a BO.Currency, or a new BO.CurrencySconosciuta when nothing matches.
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
Public Class CurrencyDM

    Public Shared Function GetAll() As SAPbobsCOM.Currencies

        Dim result As SAPbobsCOM.Currencies
        result = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oCurrencyCodes)
        result.Browser.Recordset = B1Helper.ExecuteQuery("SELECT * FROM OCRN ORDER BY ""CurrCode""")
        Return result

    End Function

    Public Shared Function GetByCodiceIso(codiceiso As String) As BO.Currency

        Dim rec As SAPbobsCOM.Recordset
        rec = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Try

            ' Single quotes in the ISO code are doubled so the value stays inside the SQL literal.
            ' The Finally block releases the recordset on every path, including the early return
            ' for no match.
            rec.DoQuery("SELECT * FROM OCRN WHERE ISOCurrCod = '" & Replace(codiceiso, "'", "''") & "'")

            If rec.EoF Then
                Return New BO.CurrencySconosciuta
            End If

            Return DataReaderToClass(rec)

        Finally
            ComUtils.Release(rec)
        End Try

    End Function

    Private Shared Function DataReaderToClass(r As SAPbobsCOM.Recordset) As BO.Currency

        Dim result As New BO.Currency

        With r.Fields

            result.Code = .Item("CurrCode").Value.ToString
            result.IsoCode = .Item("ISOCurrCod").Value.ToString

        End With

        Return result

    End Function

End Class
End Namespace
