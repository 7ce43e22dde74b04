Imports System.Data
Imports Xunit

''' <summary>
''' CONAI on a company the add-on's DB upgrade has prepared: A/P invoice 1 of 10/03/2026 from F001 (packaging
''' 1000 on 6200, transport 100 on 6300, VAT 242), posted by entry 1; A/P credit note 1 of 20/03/2026 (packaging returned,
''' 200 on 6200, VAT 44), posted by entry 2. The client's saving of its documents is not rebuilt: they are written as it
''' writes them, and the session says the form added them.
''' </summary>
<Collection("Azienda")>
Public Class ConaiTests

    Private ReadOnly App As SAPbouiCOM.Application

    Public Sub New()
        App = Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        For Each comando In {
            "INSERT INTO OCRD (CardCode, CardName, CardType) VALUES ('F001', 'Cartiera Verdi Srl', 'S')",
            "INSERT INTO OPCH (DocEntry, DocNum, ObjType, CANCELED, DocDate, CardCode, CardName, DocTotal, VatSum, TransId) VALUES (1, 1, '18', 'N', 20260310, 'F001', 'Cartiera Verdi Srl', 1342, 242, 1)",
            "INSERT INTO PCH1 (DocEntry, LineNum, AcctCode, LineTotal) VALUES (1, 0, '6200', 1000), (1, 1, '6300', 100)",
            "INSERT INTO ORPC (DocEntry, DocNum, ObjType, CANCELED, DocDate, CardCode, CardName, DocTotal, VatSum, TransId) VALUES (1, 1, '19', 'N', 20260320, 'F001', 'Cartiera Verdi Srl', 244, 44, 2)",
            "INSERT INTO RPC1 (DocEntry, LineNum, AcctCode, LineTotal) VALUES (1, 0, '6200', 200)",
            "INSERT INTO OJDT (TransId, Number, TransType, CreatedBy, RefDate) VALUES (1, 1, '18', 1, 20260310), (2, 2, '19', 1, 20260320)",
            "INSERT INTO JDT1 (TransId, Line_ID, Account, ShortName, ContraAct, Debit, Credit, GrossValue) VALUES (1, 0, '6200', '6200', 'F001', 1000, 0, 1220), " &
                "(1, 1, '6300', '6300', 'F001', 100, 0, 122), (1, 2, '1500', '1500', 'F001', 242, 0, 0), (1, 3, '2100', 'F001', '6200', 0, 1342, 0), " &
                "(2, 0, '6200', '6200', 'F001', 0, 200, 244), (2, 1, '1500', '1500', 'F001', 0, 44, 0), (2, 2, '2100', 'F001', '6200', 244, 0, 0)"}
            Azienda.Esegui(comando)
        Next
    End Sub

    Private Shared Function Flag(transId As Integer) As String
        Return CStr(VELLANIA.Common.DAL.B1Helper.ExecuteQuery($"SELECT GROUP_CONCAT(Account || U_BRABENEX_CONAI, ' ') FROM JDT1 WHERE TransId = {transId}").Fields.Item(0).Value)
    End Function

    ''' <summary>
    ''' Ticked on the invoice's form, the CONAI box flags the lines of its entry on the accounts of its lines (6200, 6300),
    ''' not VAT or the supplier; on the credit note's form, the line on 6200. Unticked, the invoice's entry stays as it is.
    ''' </summary>
    <Fact>
    Public Sub FlagConai_RigheDellaPrimaNota()
        Dim catcher As New Ring.CatchEvents()
        Try
            Azienda.Sessione("form 141", "added 141 1")
            Assert.Equal("6200N 6300N 1500N 2100N", Flag(1))

            Azienda.Sessione("set 141 BRABENEX_CO Y", "added 141 1", "answer 2", "form 181", "set 181 BRABENEX_CO Y", "added 181 1", "answer 2")
            Assert.Equal("6200Y 6300Y 1500N 2100N", Flag(1))
            Assert.Equal("6200Y 1500N 2100N", Flag(2))
            Assert.Contains("MessageBox ""Si desidera aprire la prima nota ?""", Azienda.Uscita.ToString())
        Finally
            Avvio.Stacca(catcher)
        End Try
    End Sub

    Private Shared Function Riga(r As DataRowView) As String
        Dim c = Function(n As String) r("DtoRptConaiAcquisti." & n)
        Return $"{c("TransId")} {c("TransType")} {CDec(c("Debit")):0} {CDec(c("Credit")):0} {c("ContraAct")} {c("OCRD_CardName")} {c("OPCH_DocNum")} {CDec(c("OPCH_DocTotal")):0} {c("ORPC_DocNum")}"
    End Function

    ''' <summary>
    ''' The CONAI purchases of March 2026, once flagged: entry 1, 1100 in debit (the flagged lines' sum) with the
    ''' invoice's number and total, and entry 2, 200 in credit with the credit note's. February has none: the screen says so.
    ''' </summary>
    <Fact>
    Public Sub ReportConaiAcquisti_RigheFlaggate()
        Azienda.Esegui("UPDATE JDT1 SET U_BRABENEX_CONAI = 'Y' WHERE Account IN ('6200', '6300')")

        Dim rpt = Ring.ServiziConai.GetReportConaiAcquisti(New Date(2026, 3, 1), New Date(2026, 3, 31))

        Assert.Equal({"1 18 1100 0 F001 Cartiera Verdi Srl 1 1342 0", "2 19 0 200 F001 Cartiera Verdi Srl 0 0 1"}, rpt.Rows.DataView.Cast(Of DataRowView).Select(AddressOf Riga).ToArray())

        Dim frm As New Ring.frmStampaConaiAcquisti()
        frm.Show()
        Azienda.Sessione("set @last txtDataDa 20260201", "set @last txtDataA 20260228", "press @last cmdOk")
        Assert.Contains("Dati non disponibili. Modificare e reinserire i criteri di selezione.", Azienda.Uscita.ToString())
        frm.Close()
    End Sub

End Class
