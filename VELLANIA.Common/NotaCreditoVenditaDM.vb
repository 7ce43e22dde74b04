' Reads PaidToDate and PaidFC of the ORIN document with the given DocNum into the two ByRef
' arguments. Both are reset to 0 first, so a missing document leaves them at zero.
Imports VELLANIA.Common.DAL

Public Class NotaCreditoVenditaDM

    Public Shared Sub GetDatiPagamentoByNumero(numeroFattura As Integer, ByRef paidToDate As Decimal, ByRef paidToDateFc As Decimal)

        paidToDate = 0
        paidToDateFc = 0

        Dim rec As SAPbobsCOM.Recordset

        Dim sql = "SELECT PaidToDate, PaidFC FROM ORIN WHERE DocNum = " & numeroFattura
        Try
            rec = B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        ' The recordset is released only once the query has succeeded. If several rows share the
        ' DocNum, the first one is used.
        Try
            If rec.EoF Then
                Return
            End If

            paidToDate = CDec(rec.Fields.Item("PaidToDate").Value)
            paidToDateFc = CDec(rec.Fields.Item("PaidFC").Value)
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(rec)
        End Try

    End Sub

End Class
