' Inserts and deletes one-row extensions of a document header in a user table, matched by object
' type and DocEntry and carrying a Y/N CONAI flag. Crea delegates to _Crea, which takes its code
' from UserTableDM.GetNextCodice.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO
Imports SAPbobsCOM

Public Class DocTestataEstensioneDM
  Shared Sub Crea(ByVal o As DocTestataEstensione)
      _Crea(o)
  End Sub
  Private Shared Sub _Crea(ByVal o As DocTestataEstensione)
    Dim SQL As String = ""

    Try
      Dim idr As String = UserTableDM.GetNextCodice("@BRABENEX_DOCTESTEST")

      SQL = "INSERT INTO [@BRABENEX_DOCTESTEST] ([Code], [Name], [U_ObjType], [U_DocEntry], [U_CONAI]) " &
            "VALUES ('" & idr & "', '" & idr & "', '" & Replace(o.ObjectType, "'", "''") & "', " & o.DocEntry.ToString & ", '" & IIf(o.Conai, "Y", "N").ToString & "')"
      SQL = SQL.ReplaceSquareBracketsToDoubleQuotes()

      B1Helper.ExecuteQuery(SQL)
    Catch ex As LastSqlException
      Throw
    Catch ex As Exception
      Throw New LastSqlException("Errore in creazione estensione testata documento.", ex, SQL)
    End Try
  End Sub

  Public shared Sub _Elimina(ByVal o As DocTestataEstensione)
    Dim SQL As String = ""
    Try
      ' Removes every extension row for that document, not only the first.
      SQL = "DELETE FROM ""@BRABENEX_DOCTESTEST"" WHERE ""U_ObjType"" = '" & Replace(o.ObjectType, "'", "''") & "' AND ""U_DocEntry"" = " & o.DocEntry.ToString()
      B1Helper.ExecuteQuery(SQL)
    Catch ex As Exception
      Throw New LastSqlException("Errore in estensione testata documento.", ex, SQL)
    End Try
  End Sub


End Class
