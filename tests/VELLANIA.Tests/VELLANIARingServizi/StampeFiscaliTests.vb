Imports SAPbobsCOM
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.Servizi
Imports Xunit

''' <summary>
''' The VAT settlement and VAT register prints behind the API's licence check: the same 008 calls the API's
''' Stampa makes, on a company the add-on's DB upgrade has prepared, with January 2024's documents: a sales invoice of
''' 1000 + 22% VAT (series 1), a purchase invoice of 500 + 22% (series 2) and a manual entry of 200 + 22% (series 3).
''' </summary>
<Collection("Azienda")>
Public Class StampeFiscaliTests

    Private ReadOnly Gennaio As New Date(2024, 1, 15)

    Public Sub New()
        Dim company = Azienda.Nuova()
        Context.InitializeCompany(company)
        StrutturaRing.Prepara()
        Azienda.Esegui("INSERT INTO OADM (CompnyName, CompnyAddr, TaxIdNum, TaxIdNum2, MainCurncy, SumDec) VALUES ('Azienda Prova', 'Via Roma 1', '01234567890', 'CFAZIENDA', 'EUR', 2)")
        StrutturaRing.Parametro("LIMODALI", "M")
        StrutturaRing.Parametro("SFANNINI", intero:=2024)
        StrutturaRing.Parametro("SFPERINI", "M01")
        DocumentiIva.GruppoIva("V22", "O", 22)
        DocumentiIva.GruppoIva("A22", "I", 22)
        DocumentiIva.Fattura(BoObjectTypes.oInvoices, "C001", 1, Gennaio, 1000, "V22", 220)
        DocumentiIva.Fattura(BoObjectTypes.oPurchaseInvoices, "F001", 2, Gennaio, 500, "A22", 110)
        DocumentiIva.Registrazione("30", 0, 3, Gennaio, "DEBITI", False, 200, "A22", 44)
        ' A February sale, outside the period printed.
        DocumentiIva.Fattura(BoObjectTypes.oInvoices, "C002", 1, New Date(2024, 2, 1), 300, "V22", 66)
        Context.Load()
        Context.LoadRingParams()
    End Sub

    ''' <summary>
    ''' Output VAT 220 is owed, input VAT 110 + 44 = 154 is deductible, so 66 is payable. The settlement is stored
    ''' with those figures and the page the PDF ends on, and the PDF prints them.
    ''' </summary>
    <Fact>
    Public Sub LiquidazioneIva_CalcolaCreaEStampa()
        Dim periodo = ServiziStampeFiscali.GetPeriodo("M01")
        Dim dataPlafond = ServiziLiquidazioneIva.GetDataCalcoloPlafond("M01", 2024)
        Assert.Equal(LiquidazioneIVA.EnumDataCalcoloPlafond.NonImpostata, dataPlafond)

        Dim liq = ServiziLiquidazioneIva.GetLiquidazioneIva("M01", 2024, LiquidazioneIVA.EnumDataCalcoloPlafond.Registrazione, EnumTipoDataIVA.DataRegistrazione)
        ServiziLiquidazioneIva.Crea(liq)
        Dim stampa = ServiziLiquidazioneIva.StampaInPdf(liq, 2024, periodo, False)

        Assert.Equal(220D, liq.IvaVenditeDebito)
        Assert.Equal(154D, liq.IvaAcquistiCredito)
        Assert.Equal(66D, liq.TotaleImpostaDebito)
        Assert.Equal(0D, liq.TotaleImpostaCredito)
        Dim salvata = ServiziLiquidazioneIva.GetByKey(2024, "M01")
        Assert.Equal(220D, salvata.IvaVenditeDebito)
        Assert.Equal(154D, salvata.IvaAcquistiCredito)
        Assert.Equal(1, salvata.PaginaIniziale)
        Assert.Equal(Pdf.Apri(stampa).PageCount, salvata.PaginaFinale)
        Dim testo = Pdf.Testo(Pdf.Apri(stampa))
        Assert.Contains("IvaVenditeD: 220", testo)
        Assert.Contains("IvaAcquistiC: 154", testo)
        Assert.Contains("TotImpD: 66", testo)
        Assert.Contains("CompanyName: Azienda Prova", testo)
    End Sub

    ''' <summary>
    ''' The period must follow the last one settled: February's settlement carries no credit from January (which was
    ''' payable), and January cannot be settled twice.
    ''' </summary>
    <Fact>
    Public Sub LiquidazioneIva_Sequenza()
        Dim gennaio = ServiziLiquidazioneIva.GetLiquidazioneIva("M01", 2024, LiquidazioneIVA.EnumDataCalcoloPlafond.Registrazione, EnumTipoDataIVA.DataRegistrazione)
        ServiziLiquidazioneIva.Crea(gennaio)

        Dim ancora = ServiziLiquidazioneIva.GetLiquidazioneIva("M01", 2024, LiquidazioneIVA.EnumDataCalcoloPlafond.Registrazione, EnumTipoDataIVA.DataRegistrazione)
        Dim ex = Assert.Throws(Of ValidationException)(Sub() ServiziLiquidazioneIva.Crea(ancora))
        Assert.Equal("Il periodo selezionato è già stato stampato.", ex.Message)

        Assert.Equal(LiquidazioneIVA.EnumDataCalcoloPlafond.Registrazione, ServiziLiquidazioneIva.GetDataCalcoloPlafond("M02", 2024))
        Dim febbraio = ServiziLiquidazioneIva.GetLiquidazioneIva("M02", 2024, LiquidazioneIVA.EnumDataCalcoloPlafond.Registrazione, EnumTipoDataIVA.DataRegistrazione)
        ServiziLiquidazioneIva.Crea(febbraio)
        Assert.Equal(66D, febbraio.TotaleImpostaDebito)
        Assert.Equal(0D, febbraio.MesePrecedenteCredito)
    End Sub

    ''' <summary>
    ''' A period follows another only with nothing between them: a year follows the year before, May does not follow the
    ''' first quarter (April is missing).
    ''' </summary>
    <Fact>
    Public Sub PeriodiSequenziali_SenzaSalti()
        Assert.True(ServiziStampeFiscali.IsPeriodiSequenziali("AAA", 2023, "AAA", 2024))
        Assert.False(ServiziStampeFiscali.IsPeriodiSequenziali("T01", 2024, "M05", 2024))
    End Sub

    ''' <summary>
    ''' A quarter is refused when the settings say monthly.
    ''' </summary>
    <Fact>
    Public Sub LiquidazioneIva_PeriodoDiAltraModalita_Rifiutato()
        Dim liq = ServiziLiquidazioneIva.GetLiquidazioneIva("T01", 2024, LiquidazioneIVA.EnumDataCalcoloPlafond.Registrazione, EnumTipoDataIVA.DataRegistrazione)
        Dim ex = Assert.Throws(Of ValidationException)(Sub() ServiziLiquidazioneIva.Crea(liq))
        Assert.StartsWith("Il periodo 1° Trimestre non corrisponde alla modalità IVA", ex.Message)
    End Sub

    ''' <summary>
    ''' The sales register (series 1) prints January's sales invoice alone, with its taxable amount and VAT; the
    ''' final print records pages 1 to the PDF's last as printed for January.
    ''' </summary>
    <Fact>
    Public Sub RegistroIva_StampaDefinitiva()
        Azienda.Esegui("INSERT INTO ""@BRABENEX_REGIVADEF"" (""Code"", ""Name"", ""U_Report"", ""U_UltPagPrec"", ""U_Tipo"", ""U_CatRevChargeLiqIva"", ""U_Obsoleto"") " &
                       "VALUES ('VEN', 'Registro vendite', '', 0, 'V', 'N', 'N')")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_REGIVASERIE"" (""Code"", ""LineId"", ""U_Serie"", ""U_SelRevCharge"") VALUES ('VEN', 1, 1, 'N')")
        Dim registro = ServiziRegistroIvaDefinizione.GetByKey("VEN")

        Dim stampa = ServiziRegistriIva.StampaInPdf(registro, Common.AddOn.GetAdminInfo(), 2024, ServiziStampeFiscali.GetPeriodo("M01"), True, EnumTipoDataIVA.DataRegistrazione)

        Dim testo = Pdf.Testo(Pdf.Apri(stampa))
        Assert.Contains("Titolo: Registro vendite", testo)
        Assert.Contains("Ragione C001", testo)
        Assert.Contains("1000", testo)
        Assert.Contains("220", testo)
        Assert.DoesNotContain("Ragione F001", testo)
        Assert.DoesNotContain("Ragione C002", testo)
        Dim progressivo = ServiziRegistroIvaProgressivo.GetLast("VEN")
        Assert.Equal("M01", progressivo.Periodo)
        Assert.Equal(1, progressivo.PaginaIniziale)
        Assert.Equal(Pdf.Apri(stampa).PageCount, progressivo.PaginaFinale)
    End Sub

    ''' <summary>
    ''' A reverse-charge purchase register (type "Y") prints only the reverse-charge rows of its series, with their
    ''' amounts negated; the ordinary purchase of the same series stays out.
    ''' </summary>
    <Fact>
    Public Sub RegistroIva_ReverseChargeAcquisti()
        Azienda.Esegui("INSERT INTO OVTG (Code, Name, Rate, Category, Inactive, IsEC, AcqstnRvrs, SplitPaymt, NonDedct) VALUES ('RC22', 'RC', 22, 'I', 'N', 'N', 'Y', 'N', 0)")
        DocumentiIva.Fattura(BoObjectTypes.oPurchaseInvoices, "F002", 2, Gennaio, 100, "RC22", 22)
        Azienda.Esegui("INSERT INTO ""@BRABENEX_REGIVADEF"" (""Code"", ""Name"", ""U_Report"", ""U_UltPagPrec"", ""U_Tipo"", ""U_CatRevChargeLiqIva"", ""U_Obsoleto"") " &
                       "VALUES ('RCA', 'Reverse charge acquisti', '', 0, 'Y', 'U', 'N')")
        Azienda.Esegui("INSERT INTO ""@BRABENEX_REGIVASERIE"" (""Code"", ""LineId"", ""U_Serie"", ""U_SelRevCharge"") VALUES ('RCA', 1, 2, 'N')")

        Dim stampa = ServiziRegistriIva.StampaInPdf(ServiziRegistroIvaDefinizione.GetByKey("RCA"), Common.AddOn.GetAdminInfo(), 2024,
                                                    ServiziStampeFiscali.GetPeriodo("M01"), False, EnumTipoDataIVA.DataRegistrazione)

        Dim testo = Pdf.Testo(Pdf.Apri(stampa))
        Assert.Contains("ISACQ", testo)
        Assert.DoesNotContain("STD", testo)
        Assert.Contains("Ragione F002", testo)
        Assert.Contains("-100", testo)
        Assert.DoesNotContain("Ragione F001", testo)
    End Sub

End Class
