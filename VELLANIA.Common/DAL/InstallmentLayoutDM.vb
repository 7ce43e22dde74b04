' Reads the installment rows of one payment method from CTG1 and maps each row to an
' InstallmentLayout with its number, month, days and percentage. The list keeps the order in which
' the recordset returns the rows.
Imports System.Collections.Generic
Imports VELLANIA.Common.BO
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
Public Class InstallmentLayoutDM

    Public Shared Function GetByPaymentMethod(paymentMethodCode As Integer) As IList(Of InstallmentLayout)
        Dim res As New List(Of InstallmentLayout)
        ' The code is an Integer, so it is appended unquoted.
        Dim sql As String = "SELECT * FROM CTG1 WHERE CTGCode=" & paymentMethodCode
        Dim rec As SAPbobsCOM.Recordset
        Try
            rec = DAL.B1Helper.ExecuteQuery(sql)
        Catch ex As Exception
            Throw New LastSqlException("Errore in " & Reflection.MethodBase.GetCurrentMethod.Name & ".", ex, sql)
        End Try

        ' An empty result gives an empty list rather than Nothing.
        While Not rec.EoF
            Dim installmentLayout As InstallmentLayout = DataReaderToClass(rec)
            res.Add(installmentLayout)
            rec.MoveNext()
        End While

        ComUtils.Release(rec)

        Return res
    End Function

    ''' <summary>
    ''' Reads only the current row; the caller moves forward with MoveNext.
    ''' </summary>
    Private Shared Function DataReaderToClass(rec As SAPbobsCOM.Recordset) As InstallmentLayout
        Dim o As New InstallmentLayout
        With rec.Fields
            o.PaymentMethodCode = .Item("CTGCode").Value
            o.InstallmentNo = .Item("IntsNo").Value
            o.InstallmentMonth = .Item("InstMonth").Value
            o.InstallmentDays = .Item("InstDays").Value
            o.InstallmentPercentual = .Item("InstPrcnt").Value
        End With
        Return o
    End Function
End Class
End Namespace
