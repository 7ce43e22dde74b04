' Reads and writes payment batches in two SAP Business One user tables: a header table keyed by an
' eight-digit zero-padded Code, and a detail table whose rows point back to their header through
' U_IdDistinta. GetByKey loads one header with its installments through a single left join, while
' GetDistinte lists headers only; both map rows through DataReaderToClass. The single-letter
' payment-type codes written and read here come from the paired converters TipoPagamentoToString
' and StringToTipoPagamento. Crea and Elimina run header and detail work inside one company
' transaction and roll back on failure, while Aggiorna and ChiudiDistinta change an existing
' header through the UserTable object.
Imports VELLANIA.Common.DAL
Imports PRINOFEN.Common.AppFX.Utils
Imports VELLANIA.Ring.BO
Imports SAPbobsCOM

Public Class DistintaPagamentoMassivoDM

  Public Shared Function GetByKey(ByVal idDistinta As String) As DistintaPagamentoMassivo
    ' The id is left-padded with zeros to eight characters, so "42" matches Code "00000042", and
    ' its quotes are doubled. The left join still returns the header row when the batch has no
    ' installments, with the detail columns null.
    Dim SQL As String = "SELECT A.[Code] AS [IdDistinta], A.[U_Bloccata], A.[U_Chiusa], A.[U_TipoPag], A.[U_DataCreazione], A.[U_ContoBancaInt], A.[U_DataRichEsec], B.[Code] AS [IdRata], B.[U_ObjType], B.[U_DocEntry], B.[U_InstallmentId], B.[U_Importo] " & _
                        "FROM [@BRABENEX_RINGDISPMTE] AS A " & _
                        "LEFT OUTER JOIN [@BRABENEX_RINGDISPMDE] AS B ON A.[Code] = B.[U_IdDistinta] " & _
                        $"WHERE A.[Code] = '{Replace(idDistinta.PadLeft(8, "0"), "'", "''")}' " & _
                        "ORDER BY B.[U_InstallmentId]"

    SQL = SQL.ReplaceSquareBracketsToDoubleQuotes()

    Try
      Dim rs As Recordset = B1Helper.ExecuteQuery(SQL)
      Dim distinta As DistintaPagamentoMassivo

      ' With no header row, the result is a DistintaPagamentoMassivoSconosciuta rather than
      ' Nothing, so callers always receive an object.
      If Not rs.EoF Then
        'Testata distinta
        distinta = DataReaderToClass(rs)

        'Dettaglio distinta: lo carico come righe già all'interno della distinta
        While Not rs.EoF
          ' Every joined row that carries a line adds one installment, in U_InstallmentId order.
          ' The header fields are taken from the first row only.
          If rs.Fields.Item("IdRata").IsNull() = BoYesNoEnum.tNO Then distinta.Rate.Add(DataReaderToClassRata(rs))
          rs.MoveNext()
        End While
      Else
        'Distinta di tipo sconosciuto
        distinta = New DistintaPagamentoMassivoSconosciuta()
      End If

      ComUtils.Release(rs)
      Return distinta
    Catch ex As Exception
      ' Failures from the query or from mapping are both wrapped together with the SQL text that
      ' was run.
      Throw New LastSqlException("Errore in caricamento distinta.", ex, SQL)
    End Try
  End Function


  Public Shared Function GetDistinte(ByVal tipoPagamento As DistintaPagamentoMassivo.EnTipoPagamento, ByVal soloAperte As Boolean) As IList(Of DistintaPagamentoMassivo)
    Dim rs As Recordset
    Dim lst As New List(Of DistintaPagamentoMassivo)
    Dim sql, sqlWhere As String

    sqlWhere = ""
    'Testata dintinta
    sql = "SELECT A.[Code] AS [IdDistinta], A.[U_Bloccata], A.[U_Chiusa], A.[U_TipoPag], A.[U_DataCreazione], A.[U_ContoBancaInt], A.[U_DataRichEsec] " & _
         "FROM [@BRABENEX_RINGDISPMTE] AS A "

    ' The type filter is always added, so sqlWhere is never empty here. An unmapped type becomes
    ' '' and matches only headers whose U_TipoPag is empty.
    sqlWhere &= String.Format(" AND A.[U_TipoPag] = '{0}' ", TipoPagamentoToString(tipoPagamento))

    If soloAperte Then
      sqlWhere &= $" AND A.[U_Chiusa] = '{False.ToSql()}' "
    End If

    If sqlWhere.Length > 0 Then
      ' Each condition starts with " AND " (five characters), so Substring(5) strips the first
      ' one; " AND A.[U_TipoPag] = 'U' " becomes "WHERE A.[U_TipoPag] = 'U' ".
      sqlWhere = $"WHERE {sqlWhere.Substring(5)}"
    End If

    sql &= sqlWhere
    ' Codes are zero-padded sequential numbers, so descending text order lists the newest batches
    ' first.
    sql &= "ORDER BY A.[Code] DESC"

    sql = sql.ReplaceSquareBracketsToDoubleQuotes()
    Try
      rs = B1Helper.ExecuteQuery(sql)
    Catch ex As Exception
      Throw New LastSqlException("Errore in " & System.Reflection.MethodBase.GetCurrentMethod().Name & ".", ex, sql)
    End Try

    Dim userTable As DistintaPagamentoMassivo
    While Not rs.EoF
      userTable = DataReaderToClass(rs)
      lst.Add(userTable)
      rs.MoveNext()
    End While
    ComUtils.Release(rs)

    Return lst
  End Function

  ''' <summary>
  ''' Maps only the header columns of the current row and does not move the cursor.
  ''' DataRichiestaEsecuzionePagamento is set only when the column is not null; otherwise it keeps
  ''' its default.
  ''' </summary>
  Private Shared Function DataReaderToClass(ByVal rs As Recordset) As DistintaPagamentoMassivo
    Dim res As New DistintaPagamentoMassivo()

    With rs.Fields
      res.Id = .Item("IdDistinta").Value
      res.Bloccata = ConvertHelper.StringToBool(CStr(.Item("U_Bloccata").Value))
      res.Chiusa = ConvertHelper.StringToBool(CStr(.Item("U_Chiusa").Value))
      res.TipoPagamento = StringToTipoPagamento(.Item("U_TipoPag").Value)
      res.DataCreazione = .Item("U_DataCreazione").Value
      res.CodiceContoCoGeBancaInterna = .Item("U_ContoBancaInt").Value
      Dim dataRichiesta = .Item("U_DataRichEsec").Value

      If .Item("U_DataRichEsec").IsNull() = BoYesNoEnum.tNO Then res.DataRichiestaEsecuzionePagamento = dataRichiesta

    End With

    Return res
  End Function

  ''' <summary>
  ''' Must stay in step with StringToTipoPagamento: Immediato is "U" and Posticipato is "E", and any
  ''' other value is written as "".
  ''' </summary>
  Private Shared Function TipoPagamentoToString(ByVal value As DistintaPagamentoMassivo.EnTipoPagamento) As String
    Select Case value
      Case DistintaPagamentoMassivo.EnTipoPagamento.Immediato
        Return "U"
      Case DistintaPagamentoMassivo.EnTipoPagamento.Posticipato
        Return "E"
      Case Else
        Return ""
    End Select
  End Function

  Private Shared Function StringToTipoPagamento(ByVal value As String) As DistintaPagamentoMassivo.EnTipoPagamento
    Select Case value
      Case "U"
        Return DistintaPagamentoMassivo.EnTipoPagamento.Immediato
      Case "E"
        Return DistintaPagamentoMassivo.EnTipoPagamento.Posticipato
      Case Else
        Return DistintaPagamentoMassivo.EnTipoPagamento.Sconosciuto
    End Select
  End Function

  ''' <summary>
  ''' Expects a row from the GetByKey join. IdDistinta is read from the header's aliased Code, not
  ''' from the detail table.
  ''' </summary>
  Private Shared Function DataReaderToClassRata(ByVal rec As Recordset) As DistintaPagamentoMassivoRata
    Dim result As New DistintaPagamentoMassivoRata

    With rec.Fields
      result.Id = .Item("IdRata").Value.ToString
      result.IdDistinta = .Item("IdDistinta").Value.ToString
      result.ObjType = .Item("U_ObjType").Value.ToString
      result.DocEntry = .Item("U_DocEntry").Value
      result.InstallmentId = .Item("U_InstallmentId").Value
      result.ImportoDaPagare = .Item("U_Importo").Value
    End With

    Return result
  End Function

  ''' <summary>
  ''' The header must be created first, because CreaDistintaTestata assigns e.Id and
  ''' CreaDistintaRate copies that id into each installment. On any error the transaction is rolled
  ''' back if it is still open, and the original exception is rethrown.
  ''' </summary>
  Public Shared Sub Crea(ByVal e As DistintaPagamentoMassivo)

    Try
      DataContextBase.Company.StartTransaction()
      CreaDistintaTestata(e)
      CreaDistintaRate(e)
      DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
    Catch ex As Exception
      If DataContextBase.Company.InTransaction Then
        DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
      End If
      Throw
    End Try

  End Sub

  Private Shared Sub CreaDistintaTestata(ByVal e As DistintaPagamentoMassivo)
    ' The next code is the highest existing code plus one, formatted to eight digits; a maximum of
    ' 41 gives "00000042". It is used as Name too.
    Dim newCode As String = (UserTableDM.GetMaxCodiceUT("@BRABENEX_RINGDISPMTE") + 1).ToString("00000000")
    e.Id = newCode

    Dim ut As SAPbobsCOM.UserTable = DataContextBase.Company.UserTables.Item("BRABENEX_RINGDISPMTE")
    ut.Code = newCode
    ut.Name = newCode
    With ut.UserFields.Fields
      .Item("U_Bloccata").Value = e.Bloccata.ToSql
      .Item("U_Chiusa").Value = e.Chiusa.ToSql
      .Item("U_TipoPag").Value = TipoPagamentoToString(e.TipoPagamento)
      .Item("U_DataCreazione").Value = e.DataCreazione
      .Item("U_ContoBancaInt").Value = e.CodiceContoCoGeBancaInterna
    End With

    ' Add returns 0 on success. The table object is released before the error check, and the
    ' message comes from the company's last error.
    Dim result As Integer = ut.Add()
    ComUtils.Release(ut)
    If result <> 0 Then Throw New ApplicationException(DataContextBase.Company.GetLastErrorCode & " " & DataContextBase.Company.GetLastErrorDescription)

  End Sub

  Private Shared Sub CreaDistintaRate(ByVal e As DistintaPagamentoMassivo)
    ' An empty Rate list creates only the header.
    For Each r In e.Rate
      r.IdDistinta = e.Id
      CreaRata(r)
    Next
  End Sub

  Private Shared Sub CreaRata(ByVal r As DistintaPagamentoMassivoRata)
    Dim sql As String = ""
    Dim newCode As String
    Try
      ' Each installment computes its own code from the current maximum, one row at a time.
      newCode = (UserTableDM.GetMaxCodiceUT("@BRABENEX_RINGDISPMDE") + 1).ToString("00000000")
      sql = "INSERT INTO ""@BRABENEX_RINGDISPMDE"" (""Code"", ""Name"", ""U_IdDistinta"", ""U_ObjType"", ""U_DocEntry"", ""U_InstallmentId"", ""U_Importo"") " & _
        "VALUES ('" & newCode & "', '" & newCode & "', '" & Replace(r.IdDistinta.PadLeft(8, "0"), "'", "''") & "', '" & r.ObjType.ToSql & "', " & r.DocEntry & ", " & r.InstallmentId & ", " & r.ImportoDaPagare.ToSql() & ")"

      B1Helper.ExecuteQuery(sql)

    Catch ex As LastSqlException
      Throw
    Catch ex As Exception
      Throw New LastSqlException(ex.ToString, ex, sql)
    End Try
  End Sub

  ''' <summary>
  ''' Runs outside any transaction, and r.IdDistinta must already be set by the caller.
  ''' </summary>
  Public Shared Sub AggiungiRata(ByVal r As DistintaPagamentoMassivoRata)
    CreaRata(r)
  End Sub

  ''' <summary>
  ''' The header and its installments are deleted inside one transaction, so a failure in either
  ''' delete rolls back both.
  ''' </summary>
  Public Shared Sub Elimina(ByVal e As DistintaPagamentoMassivo)
    Try
      DataContextBase.Company.StartTransaction()
      EliminaDistintaTestata(e)
      EliminaDistintaRate(e)
      DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
    Catch ex As Exception
      If DataContextBase.Company.InTransaction Then
        DataContextBase.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
      End If
      Throw
    End Try
  End Sub

  Private Shared Sub EliminaDistintaTestata(ByVal e As DistintaPagamentoMassivo)
    Dim SQL As String = ""

    Try
      ' Unlike GetByKey, e.Id is used as is, without padding.
      SQL = $"DELETE FROM ""@BRABENEX_RINGDISPMTE"" WHERE ""Code"" = '{Replace(e.Id, "'", "''")}'"
      B1Helper.ExecuteQuery(SQL)
    Catch ex As Exception
      Throw New LastSqlException(ex.ToString, ex, SQL)
    End Try

  End Sub

  Private Shared Sub EliminaDistintaRate(ByVal e As DistintaPagamentoMassivo)
    Dim SQL As String = ""

    Try
      SQL = $"DELETE FROM ""@BRABENEX_RINGDISPMDE"" WHERE ""U_IdDistinta"" = '{Replace(e.Id, "'", "''")}'"
      B1Helper.ExecuteQuery(SQL)
    Catch ex As Exception
      Throw New LastSqlException(ex.ToString, ex, SQL)
    End Try

  End Sub

  Public Shared Sub EliminaDistintaRate(idRateDistinta As IEnumerable(Of String))
    Dim SQL As String = ""

    Try
      ' Each id is quoted and its quotes are doubled; {"00000001", "00000002"} gives IN
      ' ('00000001', '00000002').
      SQL = $"DELETE FROM ""@BRABENEX_RINGDISPMDE"" WHERE ""Code"" IN ('{String.Join("', '", idRateDistinta.Select(Function(id) Replace(id, "'", "''")))}')"
      B1Helper.ExecuteQuery(SQL)
    Catch ex As Exception
      Throw New LastSqlException(ex.ToString, ex, SQL)
    End Try

  End Sub


  ''' <summary>
  ''' Only U_Bloccata, U_ContoBancaInt and U_DataRichEsec are rewritten; U_Chiusa changes through
  ''' ChiudiDistinta. A missing header raises an error.
  ''' </summary>
  Public Shared Sub Aggiorna(e As DistintaPagamentoMassivo)

    Dim ut = DataContextBase.Company.UserTables.Item("BRABENEX_RINGDISPMTE")

    If ut.GetByKey(e.Id) Then
      ut.UserFields.Fields.Item("U_Bloccata").Value = If(e.Bloccata, "Y", "N")
      ut.UserFields.Fields.Item("U_ContoBancaInt").Value = e.CodiceContoCoGeBancaInterna

      If e.DataRichiestaEsecuzionePagamento.HasValue Then
        ut.UserFields.Fields.Item("U_DataRichEsec").Value = e.DataRichiestaEsecuzionePagamento.Value
      Else
        ' An empty date clears the stored value instead of leaving the previous one.
        ut.UserFields.Fields.Item("U_DataRichEsec").SetNullValue()
      End If

      Dim result As Integer = ut.Update()
      ComUtils.Release(ut)
      If result<>0 Then Throw New ApplicationException(DataContextBase.Company.GetLastErrorCode & " " & DataContextBase.Company.GetLastErrorDescription)
    Else
      ComUtils.Release(ut)
      Throw New ApplicationException($"Distinta {e.Id} non trovata.")
    End If

  End Sub

  ''' <summary>
  ''' Writes "Y" to close the batch and "N" to reopen it. Throws when no header has that code.
  ''' </summary>
  Public Shared Sub ChiudiDistinta(idDistinta As String, chiudi As Boolean)
    Dim ut = DataContextBase.Company.UserTables.Item("BRABENEX_RINGDISPMTE")

    If ut.GetByKey(idDistinta) Then
      ut.UserFields.Fields.Item("U_Chiusa").Value = If(chiudi, "Y", "N")
      Dim result As Integer = ut.Update()
      ComUtils.Release(ut)
      If result <> 0 Then Throw New ApplicationException(DataContextBase.Company.GetLastErrorCode & " " & DataContextBase.Company.GetLastErrorDescription)
    Else
      Throw New ApplicationException($"Distinta {idDistinta} non trovata.")
    End If
  End Sub
End Class
