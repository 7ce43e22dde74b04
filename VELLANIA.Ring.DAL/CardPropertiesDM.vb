' Reads every row of OCQG in GroupCode order and returns each as a CardProperties holding its
' group code and name. An empty table gives an empty list, and any failure is rethrown as a
' LastSqlException carrying the query text.
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common.DAL

Public Class CardPropertiesDM

    Public Shared Function GetAll() As IList(Of CardProperties)
        Dim cps As New List(Of CardProperties)
        Dim rs As SAPbobsCOM.Recordset
        Dim sql As String

        sql = "SELECT * FROM OCQG ORDER BY GroupCode"
        Try
            rs = B1Helper.ExecuteQuery(sql)
            While rs.EoF = False
                Dim cp As New CardProperties
                cp.GroupCode = CInt(rs.Fields.Item("GroupCode").Value)
                cp.GroupName = rs.Fields.Item("GroupName").Value.ToString
                cps.Add(cp)
                rs.MoveNext()
            End While
        Catch ex As Exception
            Throw New VELLANIA.Common.DAL.LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name, ex, sql)
        End Try
        Return cps
    End Function

End Class
