' Loads, replaces and recalculates a business partner's declarations of intent, which are stored
' in "@BRABENEX_DICHINTBP". GetByCodiceBP reads the partner's rows newest first and maps each one
' through DataReaderToClass. Salva deletes all of the partner's rows and reinserts the given list
' in one transaction, keeping existing Codes and numbering new ones after the highest known Code.
' RicalcolaConsumo runs a stored procedure, using CALL syntax on HANA and EXEC syntax otherwise.
Imports System.Reflection
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO
Imports SAPbobsCOM

Public Class DichiarazioneIntentoBPDM

#Region " Read "

    ''' <summary>
    ''' Rows are sorted by year, then date, then number, each descending, so the latest declaration
    ''' comes first.
    ''' </summary>
    Public Overloads Shared Function GetByCodiceBP(codiceBP As String) As IList(Of DichiarazioneIntentoBP)
        Dim SQL As String = ""
        Dim out As New List(Of DichiarazioneIntentoBP)()
        Dim recSet As Recordset
        Dim item As New DichiarazioneIntentoBP()

        Try
            SQL = "SELECT A.* " +
                  "FROM ""@BRABENEX_DICHINTBP"" A " +
                  $"WHERE ""U_CodiceBP"" = '{Replace(codiceBP, "'", "''")}' " +
                  "ORDER BY ""U_Dich_Anno"" DESC, ""U_Dich_Data"" DESC, ""U_Dich_Numero"" DESC"

            recSet = B1Helper.ExecuteQuery(SQL)

            While recSet.EoF = False
                item = DataReaderToClass(recSet)

                out.Add(item)

                recSet.MoveNext()
            End While
        Catch e As Exception
            Throw New LastSqlException($"Errore In {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try

        Return out
    End Function

    ''' <summary>
    ''' Maps only the current row; the caller advances the recordset. The two nullable dates are
    ''' assigned only when the field is not null, so otherwise the property keeps its default value.
    ''' </summary>
    Private Shared Function DataReaderToClass(rec As Recordset) As DichiarazioneIntentoBP
        Dim dichiarazione As New DichiarazioneIntentoBP

        dichiarazione.Id = CStr(rec.Fields.Item("Code").Value)
        dichiarazione.CodiceBp = CStr(rec.Fields.Item("U_CodiceBP").Value)

        dichiarazione.Numero = CStr(rec.Fields.Item("U_Dich_Numero").Value)
        dichiarazione.Anno = CInt(rec.Fields.Item("U_Dich_Anno").Value)
        dichiarazione.Data = CDate(rec.Fields.Item("U_Dich_Data").Value)

        dichiarazione.AgenziaEntrate_NumeroProtocolloRicezioneParte1 = CStr(rec.Fields.Item("U_ADE_Num1ProtRic").Value)
        dichiarazione.AgenziaEntrate_NumeroProtocolloRicezioneParte2 = CInt(rec.Fields.Item("U_ADE_Num2ProtRic").Value)

        If rec.Fields.Item("U_ADE_DataRicezione").IsNull() = BoYesNoEnum.tNO Then
            dichiarazione.AgenziaEntrate_DataRicezione = CDate(rec.Fields.Item("U_ADE_DataRicezione").Value)
        End If

        dichiarazione.ProtocolloInterno_Numero = CStr(rec.Fields.Item("U_ProtInt_Numero").Value)

        If rec.Fields.Item("U_ProtInt_Data").IsNull() = BoYesNoEnum.tNO Then
            dichiarazione.ProtocolloInterno_Data = CDate(rec.Fields.Item("U_ProtInt_Data").Value)
        End If

        dichiarazione.Dati_ImportoFinoAConcorrenza = CDec(rec.Fields.Item("U_Dati_ImportoFinoA").Value)

        dichiarazione.Annotazioni = CStr(rec.Fields.Item("U_Annotazioni").Value)

        dichiarazione.ImportoConsumato = CDec(rec.Fields.Item("U_ImportoConsumato").Value)
        ' The flag is read with CBool; InserisciDichiarazioni writes it through ToSqlAsInt.
        dichiarazione.ConsumoCalcolato = CBool(rec.Fields.Item("U_ConsumoCalcolato").Value)

        Return dichiarazione
    End Function

#End Region

#Region " Save "

    ''' <summary>
    ''' Unlike the other savers here, the original exception is rethrown unchanged after the
    ''' rollback.
    ''' </summary>
    Public Shared Sub Salva(codiceBP As String,
                            dichiarazioni As IList(Of DichiarazioneIntentoBP))
        Try
            DataContextBase.Company.StartTransaction()
            ' The delete is filtered by the codiceBP parameter, but the inserts use each item's
            ' own CodiceBp.
            EliminaDichiarazioni(codiceBP)
            InserisciDichiarazioni(dichiarazioni)
            DataContextBase.Company.EndTransaction(BoWfTransOpt.wf_Commit)
        Catch e As Exception
            If DataContextBase.Company.InTransaction Then
                DataContextBase.Company.EndTransaction(BoWfTransOpt.wf_RollBack)
            End If
            Throw
        End Try
    End Sub

    Private Shared Sub EliminaDichiarazioni(codiceBP As String)
        Dim SQL As String = ""

        Try
            SQL = $"DELETE FROM ""@BRABENEX_DICHINTBP"" WHERE ""U_CodiceBP"" = '{Replace(codiceBP, "'", "''")}'"

            B1Helper.ExecuteQuery(SQL)
        Catch e As Exception
            Throw New LastSqlException($"Errore In {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try
    End Sub

    Private Shared Sub InserisciDichiarazioni(dichiarazioni As IList(Of DichiarazioneIntentoBP))
        Dim SQL As String = ""
        Dim ID As String
        Dim maxIdLista As Long = 0
        Dim valoreId As Long

        Try
            ' The delete has already removed this partner's rows, so the table maximum no longer
            ' counts their Codes. Example: the table maximum is 30 and the list holds a new item
            ' before one with Id "00000031". Without this scan the new item would get 31 and then
            ' collide with the reinserted 31; with it, the new item gets 32.
            For Each d In dichiarazioni
                If Not String.IsNullOrWhiteSpace(d.Id) AndAlso Long.TryParse(d.Id, valoreId) AndAlso valoreId > maxIdLista Then
                    maxIdLista = valoreId
                End If
            Next

            Using iterator = dichiarazioni.GetEnumerator
                While iterator.MoveNext()
                    Dim item = iterator.Current

                    ' A blank Id marks a new declaration, which gets the highest Code, in the table
                    ' or among the Ids in the list, plus one, zero-padded to 8 digits: 41 becomes
                    ' "00000042". A non-blank Id is kept, so a declaration keeps the same Code across saves.
                    If String.IsNullOrWhiteSpace(item.Id) Then
                        ID = (Math.Max(UserTableDM.GetMaxCodiceUT("@BRABENEX_DICHINTBP"), maxIdLista) + 1).ToString("00000000")
                    Else
                        ID = item.Id
                    End If

                    SQL = "INSERT INTO ""@BRABENEX_DICHINTBP"" " +
                          "(""Code"", ""Name"", ""U_CodiceBP"", ""U_Dich_Numero"", ""U_Dich_Anno"", ""U_Dich_Data"", ""U_ADE_Num1ProtRic"", ""U_ADE_Num2ProtRic"", ""U_ADE_DataRicezione"", ""U_ProtInt_Numero"", ""U_ProtInt_Data"", ""U_Dati_ImportoFinoA"", ""U_Annotazioni"", ""U_ImportoConsumato"", ""U_ConsumoCalcolato"") " +
                          $"VALUES ('{ID}', '{ID}', '{Replace(item.CodiceBp, "'", "''")}', '{Replace(item.Numero, "'", "''")}', {item.Anno}, '{item.Data.ToSql()}', '{Replace(item.AgenziaEntrate_NumeroProtocolloRicezioneParte1, "'", "''")}', {item.AgenziaEntrate_NumeroProtocolloRicezioneParte2.ToSql()}, " +
                          $"{item.AgenziaEntrate_DataRicezione.ToSql()}, '{Replace(item.ProtocolloInterno_Numero, "'", "''")}', {item.ProtocolloInterno_Data.ToSql()}, {item.Dati_ImportoFinoAConcorrenza.ToSql()}, '{Replace(item.Annotazioni, "'", "''")}', {item.ImportoConsumato.ToSql()}, {item.ConsumoCalcolato.ToSqlAsInt()})"

                    B1Helper.ExecuteQuery(SQL)
                End While
            End Using
        Catch e As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", e, SQL)
        End Try
    End Sub

    ''' <summary>
    ''' Runs outside any transaction. A supplier card type is passed as 'S'; every other card type
    ''' is passed as 'C'.
    ''' </summary>
    Public Shared Sub RicalcolaConsumo(codiceBP As String,
                                      anno As Integer,
                                      cardType As BoCardTypes)
        Dim SQL As String
        Dim sCardType As String = If(cardType = BoCardTypes.cSupplier, "S", "C")

        ' The last procedure argument is a '?' placeholder on HANA and NULL in the EXEC form.
        If DataContextBase.IsHana Then
            SQL = $"CALL BRABENEX_SP_Ring_DI_RicalcolaConsumo ('{Replace(codiceBP, "'", "''")}', {anno}, '{sCardType}', ?)"
        Else
            SQL = $"EXEC BRABENEX_SP_Ring_DI_RicalcolaConsumo '{Replace(codiceBP, "'", "''")}', {anno}, '{sCardType}', NULL"
        End If

        Try
            ' Any result set the procedure returns is ignored.
            B1Helper.ExecuteQuery(SQL)
        Catch ex As Exception
            Throw New LastSqlException($"Errore in {MethodBase.GetCurrentMethod().Name}.", ex, SQL)
        End Try
    End Sub

#End Region

End Class
