' Loads every row of "@BRABENEX_CFLFRMTYPE" as a CflFormType, pairing a form type with a card-code
' column id, and returns them in database order.
Imports VELLANIA.Ring.BO
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL
Public Class CflFormTypeDM

    Public Shared Function GetAll() As IList(Of CflFormType)
        Dim cfls As New List(Of CflFormType)
        Dim rs As Recordset
        Dim sql As String

        ' The recordset comes straight from the company object, not from B1Helper. Because this
        ' runs outside the Try, a failure here is not wrapped in LastSqlException.
        rs = CType(DataContextBase.Company.GetBusinessObject(BoObjectTypes.BoRecordset), Recordset)

        sql = "SELECT ""U_FormType"", ""U_CardCodeColId"" FROM ""@BRABENEX_CFLFRMTYPE"""
        Try
            rs.DoQuery(sql)
            While rs.EoF = False
                Dim cfl As New CflFormType
                cfl.FormType = rs.Fields.Item("U_FormType").Value.ToString
                cfl.CardCodeColId = rs.Fields.Item("U_CardCodeColId").Value.ToString
                cfls.Add(cfl)
                rs.MoveNext()
            End While
        Catch ex As Exception
            Throw New VELLANIA.Common.DAL.LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex, sql)
        End Try
        Return cfls
    End Function

End Class
