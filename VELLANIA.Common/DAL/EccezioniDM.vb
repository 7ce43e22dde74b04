' Writes exception records into a user table whose name is set through SetTabellaEccezioni and
' kept in shared state for the other two methods. TabellaEccezioniEsiste checks that the table is
' registered as an SAP user table. Crea inserts one row keyed by the next number after the current
' maximum Code. SetTabellaEccezioni must run first; otherwise the existence check throws, and Crea
' builds SQL with an empty table name.
Imports PRINOFEN.Common.AppFX.Utils

Namespace DAL
Friend Class EccezioniDM

    Private Shared _TabellaEccezioni As String

    Friend Shared Sub SetTabellaEccezioni(nometabella As String)
        _TabellaEccezioni = nometabella
    End Sub

    Friend Shared Function TabellaEccezioniEsiste() As Boolean
        If String.IsNullOrWhiteSpace(_TabellaEccezioni) Then
            Throw New ApplicationException("Nome tabella eccezioni non impostato.")
        End If

        Dim result As Boolean
        Dim oTable As SAPbobsCOM.UserTablesMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)

        Try
            ' UserTablesMD knows user tables without the '@' used in SQL, so a name such as '@LOG'
            ' is looked up as 'LOG'.
            result = oTable.GetByKey(_TabellaEccezioni.Replace("@", ""))
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(oTable)
        End Try

        Return result
    End Function

    Friend Shared Sub Crea(eccezione As BO.Eccezione)

        Dim rec As SAPbobsCOM.Recordset
        Dim sql As String
        rec = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        ' If the current maximum Code is 41, NewId is '00000042'. Both Code and Name get this
        ' value.
        Dim NewId As String = (UserTableDM.GetMaxCodiceUT(_TabellaEccezioni) + 1).ToString("00000000")

        ' U_Ora is written as a bare number, so 14:05 becomes 1405. U_Data uses yyyyMMdd, and the
        ' text fields have single quotes doubled.
        sql = "" _
              & "INSERT INTO """ & _TabellaEccezioni & """ (""Code"", ""Name"", ""U_Data"", ""U_Ora"", ""U_Messaggio"", ""U_Stack"", ""U_UltimoSql"", ""U_Utente"") " _
              & "VALUES (" _
              & "'" & NewId & "', " _
              & "'" & NewId & "', " _
              & "'" & eccezione.Data.ToString("yyyyMMdd") & "', " _
              & "" & eccezione.Ora.ToString("HHmm") & ", " _
              & "'" & eccezione.Messaggio.Replace("'", "''") & "', " _
              & "'" & eccezione.Stack.Replace("'", "''") & "', " _
              & "'" & eccezione.UltimoSql.Replace("'", "''") & "', " _
              & "'" & eccezione.Utente.Replace("'", "''") & "'" _
              & ")"

        Try
            rec.DoQuery(sql)
        Catch ex As Exception
            Throw
        Finally
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(rec)
        End Try

    End Sub

End Class
End Namespace
