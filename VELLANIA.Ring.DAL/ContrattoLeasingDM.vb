' Loads leasing contracts from the @BRABENEX_CONTRLEASIN user table. EseguiQuery turns the filled
' fields of a ContrattoLeasingQuery into a WHERE clause, runs it through B1Helper and maps each
' row with DataReaderToClass into a ContrattoLeasingProxy. GetByKey reuses EseguiQuery with only
' the contract number set, and returns a ContrattoLeasingSconosciuto instead of Nothing when no
' row matches.
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

Public Class ContrattoLeasingDM

  ''' <summary>
  ''' The filters are joined with AND. A query with no field set returns every row of the table.
  ''' </summary>
  Public Shared Function EseguiQuery(q As ContrattoLeasingQuery) As IList(Of ContrattoLeasing)
    Dim l As New List(Of ContrattoLeasing)

    Dim rs As SAPbobsCOM.Recordset

    Dim where As String = ""


    ' Each condition starts with " AND " so the first one can be cut off later. Single quotes
    ' inside text values are doubled so they stay within the SQL literal.
    If Not String.IsNullOrWhiteSpace(q.CodiceBP) Then
      where &= $" AND ""U_CodiceBP"" = '{q.CodiceBP.Replace("'", "''")}' "
    End If

    If Not String.IsNullOrWhiteSpace(q.NumeroContratto) Then
      where &= $" AND ""U_NumContratto"" = '{q.NumeroContratto.Replace("'", "''")}' "
    End If

    ' Concluso has three states. Nothing adds no filter, True keeps rows stored as 'S', and False
    ' keeps rows that are NULL or 'N'; any other stored value matches neither.
    If q.Concluso.HasValue Then
      If q.Concluso.Value Then
        where &= $" AND ""U_Concluso"" = 'S'"
      Else
        where &= $" AND (""U_Concluso"" IS NULL OR ""U_Concluso"" = 'N')"
      End If
    End If

    If where.Length > 0 Then
      ' Substring(5) removes the leading " AND " of the first condition. For example, " AND
      ' "U_Concluso" = 'S'" becomes WHERE "U_Concluso" = 'S'.
      where = $"WHERE {where.Substring(5)}"
    End If

    Dim sql = $"SELECT * FROM ""@BRABENEX_CONTRLEASIN"" "

    sql &= where

    Try
      rs = B1Helper.ExecuteQuery(sql)
    Catch ex As Exception
      Throw New LastSqlException($"Errore in {System.Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
    End Try

    While Not rs.EoF
      Dim c = ContrattoLeasingDM.DataReaderToClass(rs)
      l.Add(c)

      rs.MoveNext()
    End While

    Return l

  End Function

  ''' <summary>
  ''' The contract with this number, or a ContrattoLeasingSconosciuto when there is none.
  ''' </summary>
  Public Shared Function GetByKey(numeroContratto As String) As ContrattoLeasing
    ' A blank number skips the query. Without this check EseguiQuery would apply no filter, and
    ' the first contract in the table would come back.
    If String.IsNullOrWhiteSpace(numeroContratto) Then Return New ContrattoLeasingSconosciuto()
    Dim contratti = EseguiQuery(New ContrattoLeasingQuery With {.NumeroContratto = numeroContratto})
    ' If several rows share the number, the first one the query returns is used. The SELECT has no
    ' ORDER BY.
    If contratti.Any Then Return contratti(0)
    Return New ContrattoLeasingSconosciuto()
  End Function

#Region "Funzioni private"

  ''' <summary>
  ''' Most fields take the raw field Value through implicit conversion. IdBanca and
  ''' NumeroRatePrimoAnno are converted explicitly with CInt.
  ''' </summary>
  Private Shared Function DataReaderToClass(rec As SAPbobsCOM.Recordset) As ContrattoLeasing
    Dim c = New ContrattoLeasingProxy

    c.Id = rec.Fields.Item("Code").Value
    c.CodiceBP = rec.Fields.Item("U_CodiceBP").Value
    c.NumeroContratto = rec.Fields.Item("U_NumContratto").Value
    c.Descrizione = rec.Fields.Item("U_Descrizione").Value
    c.DataInizio = rec.Fields.Item("U_DataInizio").Value
    c.NumeroRatePeriodiche = rec.Fields.Item("U_NumRatePeriodo").Value
    c.NumeroTotaleRate = rec.Fields.Item("U_NumRateTotali").Value
    c.ImportoCanoneAnticipato = rec.Fields.Item("U_CanoneAnticipato").Value
    c.ImportoCanonePeriodico = rec.Fields.Item("U_CanonePeriodico").Value
    c.ValoreBene = rec.Fields.Item("U_ValoreBene").Value
    c.ValoreContratto = rec.Fields.Item("U_ValoreContratto").Value
    c.Periodicita = StringToPeriodicita(rec.Fields.Item("U_Periodicita").Value)
    c.DataContratto = rec.Fields.Item("U_DataContratto").Value
    c.DataFineContratto = rec.Fields.Item("U_DataFineContratto").Value
    c.CodiceIva = rec.Fields.Item("U_CodiceIva").Value
    c.IdBanca = CInt(rec.Fields.Item("U_IdBanca").Value)
    c.ContoLeasing = rec.Fields.Item("U_ContoLeasing").Value
    c.NumeroRatePrimoAnno = CInt(rec.Fields.Item("U_NumRatePrimoAnno").Value)
    c.CodiceFornitoreBene = rec.Fields.Item("U_FornitoreBene").Value
    c.MatricolaBene = rec.Fields.Item("U_MatricolaBene").Value
    c.ContoImmobilizzazione = rec.Fields.Item("U_ContoImmob").Value
    c.Note = rec.Fields.Item("U_Note").Value
    c.DataRiscatto = rec.Fields.Item("U_DataRiscatto").Value
    c.ValoreRiscatto = rec.Fields.Item("U_ValoreRiscatto").Value
    c.GiornoAddebito = rec.Fields.Item("U_GiornoAddebito").Value
    ' Only the exact string "S" gives True; "N", an empty value or anything else gives False.
    ' ContrattoConcluso below follows the same rule.
    c.AssicurazioneCompresa = IIf(CStr(rec.Fields.Item("U_AssicurazComp").Value) = "S", True, False)
    c.DescrizioneAssicurazione = rec.Fields.Item("U_AssicurazDes").Value
    c.NumeroLibroCespite = rec.Fields.Item("U_NumLibroCes").Value
    c.NumeroLibroCespiteOfficina = rec.Fields.Item("U_NumLibroCesOff").Value
    c.AliquotaAmmortamento = rec.Fields.Item("U_AliqAmmortam").Value
    c.AliquotaAmmortamentoPrimoAnno = rec.Fields.Item("U_AliqAmmort1A").Value
    c.ContrattoConcluso = (CStr(rec.Fields.Item("U_Concluso").Value) = "S")

    Return c
  End Function

  ''' <summary>
  ''' Codes that are not recognised, including an empty one, map to Nessuna instead of failing. For
  ''' example, "X" gives Nessuna.
  ''' </summary>
  Private Shared Function StringToPeriodicita(value As String) As ContrattoLeasing.EnPeriodicita
    Select Case value
      Case "M" : Return ContrattoLeasing.EnPeriodicita.Mensile
      Case "T" : Return ContrattoLeasing.EnPeriodicita.Trimestrale
      Case "A" : Return ContrattoLeasing.EnPeriodicita.Annuale
      Case Else : Return ContrattoLeasing.EnPeriodicita.Nessuna
    End Select
  End Function

#End Region

End Class
