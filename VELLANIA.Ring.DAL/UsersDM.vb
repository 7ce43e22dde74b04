' Reads users from OUSR with GROUPS = 0 through SAPbobsCOM Users objects, either as a list of
' separately loaded objects or as a single object that browses the query result. Any failure is
' rethrown as a LastSqlException carrying the SQL.
Imports VELLANIA.Common.DAL

Public Class UsersDM

    ''' <summary>
    ''' Superusers are excluded, and rows are sorted by U_NAME. Each row gets its own Users object
    ''' loaded by INTERNAL_K, and rows that GetByKey cannot load are skipped.
    ''' </summary>
    Public Shared Function GetAllNonSuperusers() As IList(Of SAPbobsCOM.Users)
        Dim lst As New List(Of SAPbobsCOM.Users)
        Dim sql As String = "SELECT * FROM OUSR WHERE SUPERUSER = 'N' AND GROUPS = 0 ORDER BY U_NAME"
        Try
            Dim rst As SAPbobsCOM.Recordset = B1Helper.ExecuteQuery(sql)
            While rst.EoF = False
                Dim user As SAPbobsCOM.Users = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUsers)
                If user.GetByKey(rst.Fields.Item("INTERNAL_K").Value) Then
                    lst.Add(user)
                End If
                rst.MoveNext()
            End While
            Return lst
        Catch ex As Exception
            Throw New LastSqlException(String.Format("Errore in {0}", System.Reflection.MethodBase.GetCurrentMethod().Name), ex, sql)
        End Try
    End Function

    ''' <summary>
    ''' Superusers are included, and rows are sorted by USER_CODE. A single Users object is
    ''' returned, with its Browser bound to the recordset, so the caller steps through the users
    ''' with the Browser instead of a list.
    ''' </summary>
    Public Shared Function GetAll() As SAPbobsCOM.Users
        Dim lst As New List(Of SAPbobsCOM.Users)
        Dim sql As String = "SELECT * FROM OUSR WHERE GROUPS = 0  ORDER BY USER_CODE"
        Try
            Dim rst As SAPbobsCOM.Recordset = B1Helper.ExecuteQuery(sql)
            Dim user As SAPbobsCOM.Users = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUsers)
            user.Browser.Recordset = rst
            Return user
        Catch ex As Exception
            Throw New LastSqlException(String.Format("Errore in {0}", System.Reflection.MethodBase.GetCurrentMethod().Name), ex, sql)
        End Try
    End Function

End Class
