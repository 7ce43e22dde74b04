' Reads single values from the OFPR posting-period table. GetIndicatore finds the period whose
' F_RefDate to T_RefDate range contains a date and returns its Indicator. GetCategoryByKey returns
' the Category of the period with a given AbsEntry. Both return an empty string when no row
' matches, wrap any failure in ApplicationException, and release the recordset in Finally.
Imports SAPbobsCOM
Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Common.Eccezioni
Imports VELLANIA.Common.DAL

Namespace DAL

Public Class PeriodoContabileDM

    Public Shared Function GetIndicatore(dataRiferimento As Date) As String

        Dim r As Recordset
        r = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Try

            ' Both bounds are inclusive, so a date equal to T_RefDate still matches. If periods
            ' overlap, only the first returned row is used.
            r.DoQuery("SELECT ""Indicator"" FROM ""OFPR"" WHERE ""F_RefDate"" <= '" & dataRiferimento.ToSql & "' AND ""T_RefDate"" >= '" & dataRiferimento.ToSql & "'")

            If r.EoF Then
                Return ""
            End If

            Return r.Fields.Item("Indicator").Value.ToString

        Catch ex As Exception
            Throw New ApplicationException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name, ex)
        Finally
            ComUtils.Release(r)
        End Try

    End Function

    Public Shared Function GetCategoryByKey(absEntry As Integer) As String

        Dim queryString As String
        Dim r As Recordset
        r = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Try

            queryString = "SELECT Category FROM OFPR WHERE AbsEntry = " & absEntry
            r.DoQuery(queryString)

            If r.EoF Then
                Return ""
            End If
            Return r.Fields.Item("Category").Value.ToString

        Catch ex As Exception
            Throw New ApplicationException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name, ex)
        Finally
            ComUtils.Release(r)
        End Try

    End Function

End Class

End Namespace
