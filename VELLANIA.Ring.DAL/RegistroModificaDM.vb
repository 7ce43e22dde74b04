' Writes change-log rows into the @BRABENEX_RINGREGMOD user table with one INSERT per
' RegistroModifica through a DI API recordset. The list overload calls the single-item overload in
' order, so an error stops the loop and leaves the rows already inserted in place.
Imports VELLANIA.Common
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

Friend Class RegistroModificaDM

    Friend Shared Sub Crea(ByVal o As RegistroModifica)
        Dim sql As String = ""
        ' The key is the table's current maximum code plus one, zero-padded to eight digits (max
        ' 41 gives "00000042"), and it fills both Code and Name.
        Dim codice As String = String.Format("{0:00000000}", UserTableDM.GetMaxCodiceUT("@BRABENEX_RINGREGMOD") + 1)
        Dim rec As SAPbobsCOM.Recordset = CType(DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset), SAPbobsCOM.Recordset)
        ' The time is stored as four digits, hours then minutes, so 14:05 becomes "1405".
        Dim aOra As String = o.Ora.ToString("HHmm")

        Try
            sql = "INSERT INTO ""@BRABENEX_RINGREGMOD"" (""Code"", ""Name"", ""U_Data"", ""U_Ora"", ""U_CodUtente"", ""U_Archivio"", ""U_Modifica"") " &
                  "VALUES ('" & codice & "', '" & codice & "', '" & o.Data.ToSql & "', '" & aOra & "', '" & Replace(o.CodiceUtente, "'", "''") & "', '" & Replace(o.Archivio, "'", "''") & "', '" & o.DescrizioneModifica.Replace("'", "''") & "')"
            rec.DoQuery(sql)
        Catch ex As Exception
            ' The failing SQL text travels with the exception so the caller can see which
            ' statement broke.
            Throw New LastSqlException("Errore in inserimento registro modifica.", ex, sql)
        Finally
            ' The COM recordset is released in Finally so it is freed on both success and failure.
            PRINOFEN.Common.AppFX.Utils.ComUtils.Release(rec)
        End Try
    End Sub

    Friend Shared Sub Crea(ByVal lista As List(Of RegistroModifica))
        For Each registro In lista
            Crea(registro)
        Next
    End Sub

End Class
