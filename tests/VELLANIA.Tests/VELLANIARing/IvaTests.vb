Imports System.IO
Imports SAPbobsCOM
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.Servizi
Imports Xunit

''' <summary>
''' The VAT screens opened from the add-on's menu on a company its DB upgrade has prepared, with January 2026's
''' documents: a sales invoice of 1000 + 220 VAT (series 1), a sales credit note of 100 + 22 (series 2), a purchase
''' invoice of 500 + 110 (series 3), a purchase credit note of 50 + 11 (series 4) and a purchase of 2000 without VAT
''' under the plafond (art. 8c, series 3). Worked out by hand: output VAT 220 - 22 = 198 on 900 taxable, input VAT
''' 110 - 11 = 99 on 450 + 2000 = 2450, VAT payable 198 - 99 = 99; plafond 10000 - 2000 = 8000 left.
''' Prints go to the browser client, which receives the PDF file.
''' </summary>
<Collection("Azienda")>
Public Class IvaTests
    Implements IDisposable

    Private ReadOnly App As SAPbouiCOM.Application
    Private ReadOnly Catcher As Ring.CatchEvents
    Private ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New()
        App = Avvio.NuovaAzienda("manager")
        Avvio.AggiornaDb()
        Azienda.Esegui("INSERT INTO OACP (AbsEntry, PeriodCat, FinancYear, Year, PeriodName) VALUES (1, '2026', '20260101', 2026, 'Esercizio 2026')")
        Azienda.Esegui("INSERT INTO NNM1 (Series, ObjectCode, SeriesName, SeriesType, Indicator) VALUES (1, '13', 'FattVen', 'D', '2026'), " &
                       "(2, '14', 'NCVen', 'D', '2026'), (3, '18', 'FattAcq', 'D', '2026'), (4, '19', 'NCAcq', 'D', '2026')")
        Azienda.Esegui("INSERT INTO OVTG (Code, Name, Rate, Category, Inactive, IsEC, AcqstnRvrs, SplitPaymt, NonDedct, Account, U_BRABENEX_Plafond, U_BRABENEX_GrpPlafond) " &
                       "VALUES ('V22', 'IVA 22', 22, 'O', 'N', 'N', 'N', 'N', 0, 'IVAVEN', 'N', NULL), ('A22', 'IVA 22', 22, 'I', 'N', 'N', 'N', 'N', 0, 'IVAACQ', 'N', NULL), " &
                       "('N8C', 'Non imp. art. 8c', 0, 'I', 'N', 'N', 'N', 'N', 0, 'IVAACQ', 'Y', '00000001')")
        Dim gennaio = Function(giorno As Integer) New Date(2026, 1, giorno)
        DocumentiIva.Fattura(BoObjectTypes.oInvoices, "C001", 1, gennaio(10), 1000, "V22", 220)
        DocumentiIva.Fattura(BoObjectTypes.oCreditNotes, "C001", 2, gennaio(20), 100, "V22", 22)
        DocumentiIva.Fattura(BoObjectTypes.oPurchaseInvoices, "F001", 3, gennaio(12), 500, "A22", 110)
        DocumentiIva.Registrazione("19", 0, 4, gennaio(25), "F001", True, 50, "A22", 11)
        DocumentiIva.Fattura(BoObjectTypes.oPurchaseInvoices, "F002", 3, gennaio(15), 2000, "N8C", 0)
        Parametri("M", "M01")
        StrutturaRing.Parametro("SFANTPDF", "S")
        StrutturaRing.Parametro("LICSAPGI", "ERARIO")
        StrutturaRing.Parametro("LITIPDAT", "P")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_RINGPARAMS"" (""Code"", ""Name"", ""U_ValoreDecimale"") VALUES ('PLPLAINI', 'PLPLAINI', 10000)")
        Context.LoadRingParams()
        Catcher = New Ring.CatchEvents()
        App.LoadBatchActions(Ring.My.Resources.Menu)
        SAPbouiCOM.StandIn.ClientType = SAPbouiCOM.BoClientType.ct_Browser
        Directory.CreateDirectory(Cartella)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SAPbouiCOM.StandIn.ClientType = SAPbouiCOM.BoClientType.ct_Desktop
        Avvio.Stacca(Catcher)
        App.Menus.RemoveEx("mnuBRABENEX_Ring")
    End Sub

    ''' <summary>The settlement mode and the first period printed (the fiscal prints' settings).</summary>
    Private Sub Parametri(modalita As String, periodoInizio As String)
        Azienda.Esegui("DELETE FROM ""@BRABENEX_RINGPARAMS"" WHERE ""Code"" IN ('LIMODALI', 'SFANNINI', 'SFPERINI')")
        StrutturaRing.Parametro("LIMODALI", modalita)
        StrutturaRing.Parametro("SFANNINI", intero:=2026)
        StrutturaRing.Parametro("SFPERINI", periodoInizio)
        Context.LoadRingParams()
    End Sub

    ''' <summary>What the session lines printed.</summary>
    Private Function Sessione(ParamArray righe As String()) As String
        Dim prima = Azienda.Uscita.ToString().Length
        Azienda.Sessione(righe)
        Return Azienda.Uscita.ToString().Substring(prima)
    End Function

    ''' <summary>The PDF the browser client received last.</summary>
    Private Function Stampato(uscita As String) As PdfSharp.Pdf.PdfDocument
        Dim riga = uscita.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).Last(Function(r) r.Contains("file sent to the browser: "))
        Return Pdf.Apri(File.ReadAllBytes(riga.Substring(riga.IndexOf(": ") + 2)))
    End Function

    ''' <summary>A settlement computed and stored as the screen stores it.</summary>
    Private Function Liquida(periodo As String) As LiquidazioneIVA
        Dim liq = ServiziLiquidazioneIva.GetLiquidazioneIva(periodo, 2026, LiquidazioneIVA.EnumDataCalcoloPlafond.Registrazione, EnumTipoDataIVA.DataRegistrazione)
        ServiziLiquidazioneIva.Crea(liq)
        Return liq
    End Function

    Private Sub Registro(codice As String, tipo As String, ParamArray serie As Integer())
        Azienda.Esegui($"INSERT INTO ""@BRABENEX_REGIVADEF"" (""Code"", ""Name"", ""U_UltPagPrec"", ""U_Tipo"", ""U_CatRevChargeLiqIva"", ""U_Obsoleto"") VALUES ('{codice}', 'Registro {codice}', 0, '{tipo}', 'N', 'N')")
        For i = 0 To serie.Length - 1
            Azienda.Esegui($"INSERT INTO ""@BRABENEX_REGIVASERIE"" (""Code"", ""LineId"", ""U_Serie"") VALUES ('{codice}', {i + 1}, {serie(i)})")
        Next
    End Sub

    ''' <summary>
    ''' A purchase register with a reverse-charge category is refused; without it, it is saved with its series.
    ''' </summary>
    <Fact>
    Public Sub RegistroIvaDefinizione_Salva()
        Dim uscita = Sessione("menu mnuBRABENEX_DefRegIva", "set @last txtDescriz Registro acquisti", "set @last cboTipoReg A", "set @last cboCatRC U",
                              "press @last cmdNuovaSe", "set @last grdSerie/Serie/1 3", "press @last 1")
        Assert.Contains("La categoria reverse charge per la liquidazione IVA non può essere impostata per questo tipo registro.", uscita)

        Sessione("set @last cboCatRC N", "press @last 1")

        Dim registro = ServiziRegistroIvaDefinizione.GetByKey("00000001")
        Assert.Equal("Registro acquisti", registro.Descrizione)
        Assert.Equal(RegistroIvaDefinizione.EnumTipo.Acquisto, registro.Tipo)
        Assert.Equal({3}, registro.Series.Select(Function(s) s.Serie))
    End Sub

    ''' <summary>
    ''' On the VAT register progressives a last page before the first is refused; a right one is saved, and a progressive removed from the grid is
    ''' deleted on OK.
    ''' </summary>
    <Fact>
    Public Sub RegistroIvaProgressivi_ModificaEdElimina()
        Registro("VEN", "V", 1, 2)
        Registro("ACQ", "A", 3, 4)
        ServiziRegistriIva.CreaProgressivoDefinitivo("ACQ", "M01", 2026, 1, 1)
        ServiziRegistriIva.CreaProgressivoDefinitivo("VEN", "M01", 2026, 1, 1)

        Dim uscita = Sessione("menu mnuBRABENEX_ProgrRegIva", "set @last grdProgres/PagFine/0 0", "press @last 1")
        Assert.Contains("L'ultima pagina non può essere minore della prima.", uscita)

        Sessione("set @last grdProgres/PagFine/0 4", "select @last grdProgres 1", "rclick @last grdProgres/RowsHeader/1", "menu 1283", "press @last 1")

        Assert.Equal(4, ServiziRegistroIvaProgressivo.GetLast("ACQ").PaginaFinale)
        Assert.IsType(Of RegistroIvaProgressivoSconosciuto)(ServiziRegistroIvaProgressivo.GetLast("VEN"))
    End Sub

    ''' <summary>
    ''' The final print of the sales register lists January's invoice (1000, 220) and credit note (100, 22) and
    ''' writes its progressive; the same period can't be printed again.
    ''' </summary>
    <Fact>
    Public Sub RegistroIvaStampa_Definitiva()
        Registro("VEN", "V", 1, 2)

        Dim uscita = Sessione("menu mnuBRABENEX_StampaRegIva", "set @last cboPeriodo M01", "set @last cboProvDef D", "set @last grdRegistr/Sel/0 Y", "press @last cmdOk")

        Dim testo = Pdf.Testo(Stampato(uscita))
        Assert.Contains("ProvDef: D", testo)
        Assert.Contains("Dati RegistroIvaDataTable: 2 righe", testo)
        Assert.Matches("\| 13 \| FC \|.*\| 1000 \| 220 \|.*\| C \| 1 \|", testo.Replace(vbLf, ""))
        Assert.Matches("\| 14 \| NC \|.*\| 100 \| 22 \|.*\| D \| 2 \|", testo.Replace(vbLf, ""))
        Dim progressivo = ServiziRegistroIvaProgressivo.GetLast("VEN")
        Assert.Equal("M01", progressivo.Periodo)
        Assert.Equal(1, progressivo.PaginaIniziale)

        uscita = Sessione("press @last cmdOk")
        Assert.Contains("Registro VEN: il periodo selezionato è già stato stampato o è precedente all'ultimo periodo stampato.", uscita)
    End Sub

    ''' <summary>
    ''' The settlement is refused while a register of the period is not printed in final; then it is computed
    ''' (198 owed, 99 deductible, 99 payable; plafond 2000 used of 10000), stored and printed, its last page recorded.
    ''' </summary>
    <Fact>
    Public Sub LiquidazioneIva_CalcolaSalvaStampa()
        Registro("VEN", "V", 1, 2)
        Dim uscita = Sessione("menu mnuBRABENEX_LiquidIva", "set @last cboPC 2026", "set @last cboPeriodo M01", "set @last cboTipData P", "set @last 94 R", "press @last 1")
        Assert.Contains("Prima di procedere è necessario stampare tutti i registri IVA in definitivo.", uscita)

        ServiziRegistriIva.CreaProgressivoDefinitivo("VEN", "M01", 2026, 1, 1)
        uscita = Sessione("press @last 1")

        Dim liq = ServiziLiquidazioneIva.GetByKey(2026, "M01")
        Assert.Equal(198D, liq.IvaVenditeDebito)
        Assert.Equal(99D, liq.IvaAcquistiCredito)
        Assert.Equal(99D, liq.TotaleImpostaDebito)
        Assert.Equal(2000D, liq.PlafondValoreAcquistiGruppoIva1)
        Assert.Equal(8000D, liq.PlafondResiduo)
        Dim stampa = Stampato(uscita)
        Assert.Contains("TotImpD: 99", Pdf.Testo(stampa))
        Assert.Equal(stampa.PageCount, liq.PaginaFinale)
    End Sub

    ''' <summary>
    ''' The F24 file of January's settlement pays 99.00 under tax code 6001 (VAT of January) from the house bank;
    ''' without the sender's SIA code no file is made.
    ''' </summary>
    <Fact>
    Public Sub LiquidazioneIva_FileF24()
        Azienda.Esegui("INSERT INTO ODSC (BankCode, BankName) VALUES ('03069', 'Banca')")
        Azienda.Esegui("INSERT INTO DSC1 (AbsEntry, BankCode, Account, Branch, IBAN, ControlKey, BankKey) VALUES (1, '03069', '000012345678', '01600', 'IT60X0306901600000012345678', 'X', '03069')")
        Dim liq = Liquida("M01")
        Dim file = Path.Combine(Cartella, "2026_M01_1.F24")
        Sessione("menu mnuBRABENEX_LiquidIva", "menu 1281", "set @last txtCode " & liq.Id, "press @last 1", "set @last bcoFunzion 1",
                 "set @last 30 CD456", "set @last 41 Milano", "set @last 43 MI", "set @last 45 Via Roma 1", "set @last txtDataPag 20260216",
                 "set @last cboBanca 1", "set @last cboFirm 0", "set @last 24 2", "set @last 48 RSSMRA80A01F205X", "set @last 56 RSSMRA80A01F205X",
                 "set @last 63 03069", "set @last 59 01600", "set @last 1000008 1")

        Assert.Contains("StatusBar [smt_Error] Indicare il codice SIA del mittente.", Sessione("file " & file, "press @last cmdOk"))
        Assert.False(IO.File.Exists(file))

        Sessione("set @last 28 AB123", "file " & file, "press @last cmdOk")

        Assert.Contains("6001" & "0000" & "2026" & "000000000009900", IO.File.ReadAllText(file))
        Assert.Equal(1, ServiziValoriDefaultF24Telematico.GetValori().Progressivo)
    End Sub

    ''' <summary>
    ''' The VAT transfer journal voucher closes output VAT 198 (debit) and input VAT 99 (credit) against the
    ''' balance account (credit 99), dated the period's last day; without a balance account in the settings it is refused.
    ''' </summary>
    <Fact>
    Public Sub LiquidazioneIva_GirocontoIva()
        Dim liq = Liquida("M01")
        Azienda.Esegui("DELETE FROM ""@BRABENEX_RINGPARAMS"" WHERE ""Code"" = 'LICSAPGI'")
        Context.LoadRingParams()
        Dim uscita = Sessione("menu mnuBRABENEX_LiquidIva", "menu 1281", "set @last txtCode " & liq.Id, "press @last 1", "set @last bcoFunzion 2", "answer 1")
        Assert.Contains("StatusBar [smt_Error] Conto di saldo non definito in parametrizzazione delle stampe fiscali.", uscita)

        StrutturaRing.Parametro("LICSAPGI", "ERARIO")
        Context.LoadRingParams()
        Sessione("set @last bcoFunzion 2", "answer 1", "answer 2")

        Dim righe = Common.DAL.B1Helper.ExecuteQuery("SELECT ""Account"" || ' ' || ""Debit"" || ' ' || ""Credit"" FROM ""BTF1"" ORDER BY ""Line_ID""")
        Dim conti As New List(Of String)
        While Not righe.EoF
            conti.Add(CStr(righe.Fields.Item(0).Value))
            righe.MoveNext()
        End While
        Assert.Equal({"IVAVEN 198 0", "IVAACQ 0 99", "ERARIO 0 99"}, conti)
        Assert.Equal(New Date(2026, 1, 31), CDate(Common.DAL.B1Helper.ExecuteQuery("SELECT ""RefDate"" FROM ""OBTF""").Fields.Item(0).Value))
    End Sub

    ''' <summary>
    ''' The first quarter's communication in monthly mode: a module a month; January's taxable sales 900 and
    ''' purchases 2450, VAT 198 owed, 99 deducted, 99 to pay.
    ''' </summary>
    <Fact>
    Public Sub ComunicazioneLiquidazioneIva_FileXml()
        Liquida("M01")
        Liquida("M02")
        Liquida("M03")
        Dim file = Path.Combine(Cartella, "IT01234567890_LI_20261.xml")

        Sessione("menu mnuBRABENEX_ComuLiqIva", "set @last 8 2026", "set @last 9 T01", "set @last 38 RSSMRA80A01F205X", "set @last 40 1",
                 "file " & file, "press @last cmdCreaFil")

        Dim iv As XNamespace = "urn:www.agenziaentrate.gov.it:specificheTecniche:sco:ivp"
        Dim moduli = XDocument.Load(file).Descendants(iv + "Modulo").ToList()
        Assert.Equal({"1", "2", "3"}, moduli.Select(Function(m) m.Element(iv + "Mese").Value))
        Dim valore = Function(nome As String) moduli(0).Element(iv + nome).Value
        Assert.Equal("900,00", valore("TotaleOperazioniAttive"))
        Assert.Equal("2450,00", valore("TotaleOperazioniPassive"))
        Assert.Equal("198,00", valore("IvaEsigibile"))
        Assert.Equal("99,00", valore("IvaDetratta"))
        Assert.Equal("99,00", valore("ImportoDaVersare"))
    End Sub

    ''' <summary>
    ''' The communication's modes: the file can be made in monthly mode; in quarterly mode the grid shows the quarter with the interest
    ''' column, and no file button. A quarter whose settlement is missing is refused.
    ''' </summary>
    <Theory>
    <InlineData("M", "M03", True)>
    <InlineData("T", "T01", False)>
    Public Sub ComunicazioneLiquidazioneIva_Modalita(modalita As String, periodo As String, mensile As Boolean)
        Parametri(modalita, periodo)
        Dim uscita = Sessione("menu mnuBRABENEX_ComuLiqIva", "set @last 8 2026", "set @last 9 T01")
        Assert.Contains("La liquidazione IVA del trimestre selezionato non è ancora stata elaborata.", uscita)

        Liquida(periodo)
        Sessione("set @last 9 T02", "set @last 9 T01")

        Dim form = App.Forms.ActiveForm
        Dim griglia As SAPbouiCOM.Grid = form.Items.Item("grdPeriod").Specific
        Assert.Equal(periodo, griglia.DataTable.GetValue("CodPer", 0))
        Assert.Equal(mensile, form.Items.Item("cmdCreaFil").Enabled)
        Assert.Equal(Not mensile, griglia.Columns.Item("VP12").Visible)
    End Sub

    ''' <summary>
    ''' The plafond summary of 2026 lists each settlement's plafond: January starts from 10000 and uses 2000,
    ''' February starts from the 8000 left.
    ''' </summary>
    <Fact>
    Public Sub RiepilogoPlafond_Stampa()
        Liquida("M01")
        Liquida("M02")

        Dim testo = Pdf.Testo(Stampato(Sessione("menu mnuBRABENEX_RiPlafond", "press @last cmdOk")))

        Assert.Contains("Dati LiquidazioneIva: 2 righe", testo)
        Assert.Contains("M01 | 2026 | 10000 | 2000 | 2000 | 0", testo)
        Assert.Contains("M02 | 2026 | 8000 | 0 | 0 | 0", testo)
    End Sub

End Class
