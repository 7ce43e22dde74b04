' Reads and checks entries of the @BRABENEX_RPTFRMTYPE user table, each a form type paired with a
' card-code column id and a grid item UID. GetAll creates its own recordset from
' DataContextBase.Company and runs DoQuery on it, while Esiste uses B1Helper.ExecuteQuery. Both
' methods pass the recordset COM object to ComUtils.Release in Finally.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common.DAL
Imports SAPbobsCOM

Public Class RptFormTypeDM

    Private Shared Function SqlText(value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    Public Shared Function GetAll() As IList(Of RptFormType)
        Dim rows As IList(Of RptFormType) = New List(Of RptFormType)
        ' The recordset is created before the Try so the Finally block can release it even when
        ' the query fails.
        Dim row As SAPbobsCOM.Recordset = CType(DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset), SAPbobsCOM.Recordset)
        Const _SQL As String = "SELECT ""U_FormType"", ""U_CardCodeColId"", ""U_GridItemUID"" FROM ""@BRABENEX_RPTFRMTYPE"""
        Dim x As RptFormType
        Try
            row.DoQuery(_SQL)
            Do While Not row.EoF
                x = New RptFormType
                x.FormType = row.Fields.Item("U_FormType").Value.ToString
                x.CardCodeColId = row.Fields.Item("U_CardCodeColId").Value.ToString
                x.GridItemUID = row.Fields.Item("U_GridItemUID").Value.ToString
                rows.Add(x)
                row.MoveNext()
            Loop
            Return rows
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {Reflection.MethodBase.GetCurrentMethod().Name}", ex, _SQL)
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(row)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one row matches all three values. A query error is wrapped with a
    ''' fixed message and the SQL.
    ''' </summary>
    Public Shared Function Esiste(formType As String, cardCodeColid As String, gridItemUid As String) As Boolean
        ' Starts as Nothing so the Finally block has a defined value to pass if ExecuteQuery
        ' throws before assignment.
        Dim row As SAPbobsCOM.Recordset = Nothing
        Dim strSQL As String = $"SELECT 1 FROM ""@BRABENEX_RPTFRMTYPE"" WHERE ""U_FormType"" = '{SqlText(formType)}' AND ""U_CardCodeColId"" = '{SqlText(cardCodeColid)}' AND ""U_GridItemUID"" = '{SqlText(gridItemUid)}'"

        Try
            row = B1Helper.ExecuteQuery(strSQL)

            If row.EoF Then Return False
            Return True
        Catch ex As Exception
            Throw New LastSqlException("Errore in caricamento distinta.", ex, strSQL)
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(row)
        End Try

    End Function

End Class
