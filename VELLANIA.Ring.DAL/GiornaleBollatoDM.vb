' Produces the data for the bound journal report. BuildSql assembles one SQL statement from a date
' range, optional document series and accounts to exclude. GetDataSetGiornaleBollato runs it,
' copies each result row into the GiornaleBollato table of a DsRptGiornaleBollato, and raises
' shared events so a caller can show progress. SerializzazioneRecordsetCompletata fires once the
' query result is available, before any row is copied. RigaCaricata then fires after each row is
' added.
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

Public Class GiornaleBollatoDM

#Region "Events"
  ''' <summary>
  ''' The arguments are the rows added so far and the total row count. For example, the event
  ''' carries (3, 120) after the third of 120 rows.
  ''' </summary>
  Public Delegate Sub RigaCaricataEventHandler(righeCaricate As Long, righeTotali As Long)
  Public Shared Event RigaCaricata As RigaCaricataEventHandler

  Public Delegate Sub SerializzazioneRecordsetCompletataEventHandler()
  Public Shared Event SerializzazioneRecordsetCompletata As SerializzazioneRecordsetCompletataEventHandler
#End Region

#Region "Interface"
  ''' <summary>
  ''' Both dates are inclusive through BETWEEN. An empty list means no series filter or no account
  ''' exclusion, but neither list may be Nothing, because BuildSql calls Any() on both.
  ''' </summary>
  Public Shared Function GetDataSetGiornaleBollato(daData As DateTime, aData As DateTime, listaIdSerie As IList(Of Integer), listaCodiciContoDaEscludere As IList(Of String)) As DsRptGiornaleBollato
    Dim ds As New DsRptGiornaleBollato
    Dim dt = ds.GiornaleBollato
    Dim row As DsRptGiornaleBollato.GiornaleBollatoRow

    Dim sql As String = BuildSql(daData, aData, listaIdSerie, listaCodiciContoDaEscludere)
    Try
      Dim rec = B1Helper.ExecuteQueryAsNetRecordset(sql)

      RaiseEvent SerializzazioneRecordsetCompletata()

      ' An error in the query or while copying any row stops the load. It is rethrown as
      ' LastSqlException together with the SQL.
      For Each rigaRec In rec.Rows
        row = dt.NewGiornaleBollatoRow
        row.TransType = rigaRec.GetField("TransType").Value
        row.TransId = rigaRec.GetField("TransId").GetIntValue
        row.Number = rigaRec.GetField("Number").GetIntValue
        row.LineMemo = rigaRec.GetField("LineMemo").Value
        row.ShortName = rigaRec.GetField("ShortName").Value
        row.RefDate = rigaRec.GetField("RefDate").GetDateValue.Value
        row.TaxDate = rigaRec.GetField("TaxDate").GetDateValue.Value
        row.CardName = rigaRec.GetField("CardName").Value
        row.Credit = rigaRec.GetField("Credit").GetDecimalValue
        row.Debit = rigaRec.GetField("Debit").GetDecimalValue
        row.AcctName = rigaRec.GetField("AcctName").Value
        row.Ref2 = rigaRec.GetField("Ref2").Value
        row.Account = rigaRec.GetField("Account").Value

        dt.AddGiornaleBollatoRow(row)
        ' LongCount counts the rows already in the table, including the one just added.
        RaiseEvent RigaCaricata(dt.LongCount, rec.Rows.Count)
      Next

    Catch ex As Exception
      Throw New LastSqlException($"Errore in {System.Reflection.MethodBase.GetCurrentMethod().Name}.", ex, sql)
    End Try

    Return ds

  End Function
#End Region


#Region "Private"
  Private Shared Function BuildSql(daData As DateTime, aData As DateTime, listaIdSerie As IList(Of Integer), listaCodiciContoDaEscludere As IList(Of String)) As String
    ' Both branches sit inside a derived table, so a single ROW_NUMBER and ORDER BY cover all
    ' rows, ordered by date, transaction and line. The first branch groups the listed transaction
    ' types by entry, short name, account and Ref2, summing Debit and Credit. Its CardName prefers
    ' the marketing document's partner over the OCRD match.
    Dim sql As String = "SELECT ROW_NUMBER() OVER ( ORDER BY ""RefDate"", ""TransId"", ""Line_ID"") AS ""RowNumber"", X.* FROM ("

    ' =============== QUERY DOCUMENTI MARKETING ======================
    sql &= $"SELECT MAX(T1.""TransType"") AS ""TransType"", T0.""TransId"" AS ""TransId"", MAX(T0.""Number"") AS ""Number"", MAX(T1.""RefDate"") AS ""RefDate"", 
       MAX(T1.""TaxDate"") AS ""TaxDate"", SUM(T1.""Credit"") AS ""Credit"", MAX(T1.""LineMemo"") AS ""LineMemo"", T1.""ShortName"" AS ""ShortName"",  
	    SUM(T1.""Debit"") AS ""Debit"", COALESCE(MAX(T9.""CardName""), MAX(T3.""CardName"")) AS ""CardName"", MAX(T4.""AcctName"") AS ""AcctName"", T0.""Ref2"" AS ""Ref2"", 
       MAX(T1.""Line_ID"") AS ""Line_ID"", T1.""Account"" 
FROM ""OJDT"" T0  
     INNER JOIN ""JDT1"" T1 ON T1.""TransId"" = T0.""TransId""  
     LEFT OUTER JOIN ""OVTG"" T2 ON T2.""Code"" = T1.""VatGroup""   
     LEFT OUTER JOIN ""OCRD"" T3 ON T3.""CardCode"" = T1.""ShortName""  
	  LEFT OUTER JOIN ""OACT"" T4 ON T4.""AcctCode"" = T1.""Account""  
	  LEFT OUTER JOIN ""B1_MarketingDocumentsView"" T9 ON T1.""TransType"" = T9.""ObjType"" And T1.""CreatedBy"" = T9.""DocEntry""  
WHERE T1.""TransType"" IN ('13','14','203','18','19','204','165','163','166','164')  
      AND T1.""RefDate"" BETWEEN '{daData.ToSql}' AND '{aData.ToSql}'
{BuildWhereSerie(listaIdSerie)}
{BuildWhereContiDaEscludere(listaCodiciContoDaEscludere)}
GROUP BY T0.""TransId"", T1.""ShortName"", T1.""Account"", T0.""Ref2""  "

    ' The second branch uses NOT IN on the same type list, so no journal line is taken by both
    ' branches. It keeps one row per journal line, and CardName comes first from the payment view,
    ' then from the marketing document view, then from OCRD.
    sql &= "UNION  " & vbCrLf

    ' =============== QUERY DOCUMENTI PAGAMENTO ======================
    sql &= $"SELECT T1.""TransType"", T0.""TransId"", T0.""Number"", T1.""RefDate"", T1.""TaxDate"", T1.""Credit"", T1.""LineMemo"", T1.""ShortName"", T1.""Debit"", 
       COALESCE(T10.""CardName"", T9.""CardName"", T3.""CardName"") AS ""CardName"", T4.""AcctName"", T0.""Ref2"", T1.""Line_ID"", T1.""Account"" 
FROM ""OJDT"" T0  
     INNER JOIN ""JDT1"" T1 ON T1.""TransId"" = T0.""TransId""  
     LEFT OUTER JOIN ""OVTG"" T2 ON T2.""Code"" = T1.""VatGroup""  
     LEFT OUTER JOIN ""OCRD"" T3 ON T3.""CardCode"" = T1.""ShortName""  
	  LEFT OUTER JOIN ""OACT"" T4 ON T4.""AcctCode"" = T1.""Account""  
     LEFT OUTER JOIN ""B1_MarketingDocumentsView"" T9 ON T1.""TransType"" = T9.""ObjType"" AND T1.""CreatedBy"" = T9.""DocEntry""  
     LEFT OUTER JOIN ""B1_PaymentsView"" T10 On T1.""TransType"" = T10.""ObjType"" And T1.""CreatedBy"" = T10.""DocEntry""  
WHERE T1.""TransType"" NOT IN ('13','14','203','18','19','204','165','163','166','164') 
      AND T1.""RefDate"" BETWEEN '{daData.ToSql}' AND '{aData.ToSql}'
{BuildWhereSerie(listaIdSerie)}
{BuildWhereContiDaEscludere(listaCodiciContoDaEscludere)}

"

    ' The outer ORDER BY matches the ROW_NUMBER order, so rows reach the dataset in numbered
    ' sequence.
    sql &= ") AS X ORDER BY ""RefDate"", ""TransId"", ""Line_ID"""

    Return sql
  End Function

  ''' <summary>
  ''' Series ids are integers and are joined without quotes. For example, {1, 4} gives AND
  ''' T0."DocSeries" IN (1,4), and an empty list adds nothing.
  ''' </summary>
  Private Shared Function BuildWhereSerie(listaIdSerie As IList(Of Integer)) As String
    If listaIdSerie.Any() Then
      Return $" AND T0.""DocSeries"" IN ({String.Join(",", listaIdSerie)})"
    End If
    Return ""
  End Function

  ''' <summary>
  ''' Ritorna la condizione per escludere i movimenti sui conti indicati
  ''' </summary>
  Private Shared Function BuildWhereContiDaEscludere(listaCodiciContoDaEscludere As IList(Of String)) As String
    ' Lines whose Account differs from ShortName always pass. Only lines where the two are equal
    ' are checked against the list. Codes that are Nothing become empty strings and quotes are
    ' doubled, so {"A'1"} gives NOT IN ('A''1').
    If listaCodiciContoDaEscludere.Any() Then
      Return String.Concat(
        " AND (T1.""Account"" <> T1.""ShortName"" OR",
        " (T1.""Account"" = T1.""ShortName""",
        $" AND T1.""Account"" NOT IN ('{String.Join("', '", listaCodiciContoDaEscludere.Select(Function(codice) If(codice, "").Replace("'", "''")))}')))")
    End If
    ' An empty list returns an empty string, which leaves a blank line in the statement and no
    ' extra condition.
    Return ""

  End Function

#End Region
End Class
