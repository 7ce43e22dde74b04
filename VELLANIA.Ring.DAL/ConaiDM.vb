' Builds purchase report rows from journal lines flagged with U_BRABENEX_CONAI = 'Y' inside a date
' range. Each entry and contra account gives one row, with the header of the source A/P invoice
' (OPCH) or A/P credit memo (ORPC) attached when one matches. The SQL runs through B1Helper, and
' each recordset row is copied field by field into a DtoRptConaiAcquisti.
Imports VELLANIA.Common.DAL
Imports VELLANIA.Ring.BO

Public Class ConaiDM

  ''' <summary>
  ''' Both date comparisons are inclusive, so a line dated exactly dataA is kept. The dates are
  ''' written into the SQL text through the ToSql extension.
  ''' </summary>
  Public Shared Function GetDtoRptConaiAcquisti(dataDa As DateTime, dataA As DateTime) As IList(Of DtoRptConaiAcquisti)
    Dim lista As New List(Of DtoRptConaiAcquisti)

    ' Debit, Credit and GrossValue are summed over the grouped columns, so several flagged lines
    ' of one entry against the same contra account become a single row. Both document joins match
    ' TransType to ObjType and CreatedBy to DocEntry. The two tables carry different ObjType
    ' values, so an entry can match OPCH or ORPC but not both.
    Dim sql = $"SELECT OJDT.""TransType"", SUM(JDT1.""Debit"") AS ""Debit"", SUM(JDT1.""Credit"") AS ""Credit"", OJDT.""TransId"", OJDT.""RefDate"", OJDT.""Number"", JDT1.""ContraAct"", SUM(JDT1.""GrossValue"") AS ""GrossValue"", OCRD.""CardName"" AS ""OCRD.CardName"",
	                   OPCH.""DocNum"" AS ""OPCH.DocNum"", OPCH.""DocDate"" AS ""OPCH.DocDate"", OPCH.""CardCode"" AS ""OPCH.CardCode"", OPCH.""CardName"" AS ""OPCH.CardName"", OPCH.""DocTotal"" AS ""OPCH.DocTotal"", OPCH.""VatSum"" AS ""OPCH.VatSum"", 
	                   ORPC.""DocNum"" AS ""ORPC.DocNum"", ORPC.""DocDate"" AS ""ORPC.DocDate"", ORPC.""CardCode"" AS ""ORPC.CardCode"", ORPC.""CardName"" AS ""ORPC.CardName"", ORPC.""DocTotal"" AS ""ORPC.DocTotal"", ORPC.""VatSum"" AS ""ORPC.VatSum""
               FROM OJDT
			        INNER JOIN JDT1 ON OJDT.""TransId"" = JDT1.""TransId"" 
			        LEFT OUTER JOIN ""OPCH"" ON ""OJDT"".""TransType"" = ""OPCH"".""ObjType"" AND ""OJDT"".""CreatedBy"" = ""OPCH"".""DocEntry"" 
			        LEFT OUTER JOIN ""ORPC"" ON ""OJDT"".""TransType"" = ""ORPC"".""ObjType"" AND ""OJDT"".""CreatedBy"" = ""ORPC"".""DocEntry"" 
			        LEFT OUTER JOIN ""OCRD"" ON ""JDT1"".""ContraAct"" = ""OCRD"".""CardCode""
               WHERE JDT1.""U_BRABENEX_CONAI"" = 'Y'
                 AND OJDT.""RefDate"" >= '{dataDa.ToSql()}' AND OJDT.""RefDate"" <= '{dataA.ToSql()}'
               GROUP BY OJDT.""TransType"", OJDT.""TransId"", OJDT.""RefDate"", OJDT.""Number"", JDT1.""ContraAct"", OCRD.""CardName"",
                 	    OPCH.""DocNum"", OPCH.""DocDate"", OPCH.""CardCode"", OPCH.""CardName"", OPCH.""DocTotal"", OPCH.""VatSum"", 
	                ORPC.""DocNum"", ORPC.""DocDate"", ORPC.""CardCode"", ORPC.""CardName"", ORPC.""DocTotal"", ORPC.""VatSum"" "

    Dim rs As SAPbobsCOM.Recordset
    Try
      rs = B1Helper.ExecuteQuery(sql)
    Catch ex As Exception
      ' Only running the query is wrapped here. A conversion error in the mapping loop below is
      ' not turned into LastSqlException.
      Throw New LastSqlException(ex.ToString, ex, sql)
    End Try

    While Not rs.EoF
      Dim dto = New DtoRptConaiAcquisti()
      dto.TransType = CStr(rs.Fields.Item("TransType").Value)
      dto.Debit = CDec(rs.Fields.Item("Debit").Value)
      dto.Credit = CDec(rs.Fields.Item("Credit").Value)
      dto.TransId = CInt(rs.Fields.Item("TransId").Value)
      dto.RefDate = CDate(rs.Fields.Item("RefDate").Value)
      dto.Number = CInt(rs.Fields.Item("Number").Value)
      dto.ContraAct = CStr(rs.Fields.Item("ContraAct").Value)
      dto.GrossValue = CDec(rs.Fields.Item("GrossValue").Value)

      ' The aliases contain a dot and are read by those exact names. Renaming an alias in the
      ' SELECT requires the same change here.
      dto.OCRD_CardName = CStr(rs.Fields.Item("OCRD.CardName").Value)

      dto.OPCH_DocNum = CInt(rs.Fields.Item("OPCH.DocNum").Value)
      dto.OPCH_DocDate = CDate(rs.Fields.Item("OPCH.DocDate").Value)
      dto.OPCH_CardCode = CStr(rs.Fields.Item("OPCH.CardCode").Value)
      dto.OPCH_CardName = CStr(rs.Fields.Item("OPCH.CardName").Value)
      dto.OPCH_DocTotal = CDec(rs.Fields.Item("OPCH.DocTotal").Value)
      dto.OPCH_VatSum = CDec(rs.Fields.Item("OPCH.VatSum").Value)
      dto.ORPC_DocNum = CInt(rs.Fields.Item("ORPC.DocNum").Value)
      dto.ORPC_DocDate = CDate(rs.Fields.Item("ORPC.DocDate").Value)
      dto.ORPC_CardCode = CStr(rs.Fields.Item("ORPC.CardCode").Value)
      dto.ORPC_CardName = CStr(rs.Fields.Item("ORPC.CardName").Value)
      dto.ORPC_DocTotal = CDec(rs.Fields.Item("ORPC.DocTotal").Value)
      dto.ORPC_VatSum = CDec(rs.Fields.Item("ORPC.VatSum").Value)

      lista.Add(dto)
      rs.MoveNext()
    End While

    Return lista
  End Function

End Class
