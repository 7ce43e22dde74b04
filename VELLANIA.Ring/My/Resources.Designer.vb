'------------------------------------------------------------------------------
' Strongly typed access to the resources of My/Resources.resx: the add-on's form XML, menu XML, stored-procedure scripts and images.
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("VELLANIA.Ring.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>
        ''' The form XML of the input box (UI/frmInputBox.vb): its message, label, input and buttons.
        ''' </summary>
        Friend ReadOnly Property AttributiAllegato() As String
            Get
                Return ResourceManager.GetString("AttributiAllegato", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_AlertPlafond_Vs1026() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_AlertPlafond_Vs1026", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_AlertPlafond_Vs1026_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_AlertPlafond_Vs1026_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_AllocaImporto_Vs1048() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_AllocaImporto_Vs1048", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_AllocaImporto_Vs1048_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_AllocaImporto_Vs1048_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_AllocaImporto_Vs1062_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_AllocaImporto_Vs1062_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1048() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1048", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1048_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1048_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1053() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1053", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1053_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1053_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1054() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1054", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1054_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1054_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1062() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1062", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1062_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1062_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1063() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1063", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1063_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_RicalcolaConsumo_Vs1063_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1048() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1048", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1048_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1048_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1050() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1050", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1050_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1050_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1060() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1060", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1060_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1060_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1062() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1062", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1062_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_DI_VerificaPlafond_Vs1062_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1019() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1019", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1020() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1020", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1022() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1022", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1024() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1024", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1042() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1042", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1042_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1042_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1048() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1048", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1048_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1048_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1052_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1052_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1060() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1060", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1060_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1060_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1065() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1065", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1065_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1065_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1070() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1070", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BRABENEX_SP_Ring_TransactionNotification_Vs1070_HANA() As String
            Get
                Return ResourceManager.GetString("BRABENEX_SP_Ring_TransactionNotification_Vs1070_HANA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BlocchiIvaPerSerie() As String
            Get
                Return ResourceManager.GetString("BlocchiIvaPerSerie", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ComunicazioneLiquidazioneIva() As String
            Get
                Return ResourceManager.GetString("ComunicazioneLiquidazioneIva", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContrattoLeasing() As String
            Get
                Return ResourceManager.GetString("ContrattoLeasing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DbReset() As String
            Get
                Return ResourceManager.GetString("DbReset", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DichiarazioniIntentoBP() As String
            Get
                Return ResourceManager.GetString("DichiarazioniIntentoBP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DocumentiAllegati() As String
            Get
                Return ResourceManager.GetString("DocumentiAllegati", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElencoAnomalieSpesometro() As String
            Get
                Return ResourceManager.GetString("ElencoAnomalieSpesometro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElencoBozze() As String
            Get
                Return ResourceManager.GetString("ElencoBozze", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElencoDistintePagMass() As String
            Get
                Return ResourceManager.GetString("ElencoDistintePagMass", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElencoDocumenti() As String
            Get
                Return ResourceManager.GetString("ElencoDocumenti", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElencoDocumentiLeasing() As String
            Get
                Return ResourceManager.GetString("ElencoDocumentiLeasing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElencoPrimeNote() As String
            Get
                Return ResourceManager.GetString("ElencoPrimeNote", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FiltriAggiuntivi() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FiltriAggiuntivi", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FiltriAggiuntiviPianoConti() As String
            Get
                Return ResourceManager.GetString("FiltriAggiuntiviPianoConti", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GeneraPrimaNotaProvvisorie() As String
            Get
                Return ResourceManager.GetString("GeneraPrimaNotaProvvisorie", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GestioneLicenza() As String
            Get
                Return ResourceManager.GetString("GestioneLicenza", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GiornaleBollatoProgressivi() As String
            Get
                Return ResourceManager.GetString("GiornaleBollatoProgressivi", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GiornaleBollatoStampa() As String
            Get
                Return ResourceManager.GetString("GiornaleBollatoStampa", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvioRiepilogoFatturato() As String
            Get
                Return ResourceManager.GetString("InvioRiepilogoFatturato", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LiqIvaCreaFileF24Telematico() As String
            Get
                Return ResourceManager.GetString("LiqIvaCreaFileF24Telematico", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LiquidazioneIVA() As String
            Get
                Return ResourceManager.GetString("LiquidazioneIVA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LiquidazioneIvaDiGruppo() As String
            Get
                Return ResourceManager.GetString("LiquidazioneIvaDiGruppo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MastriniProvvisori() As String
            Get
                Return ResourceManager.GetString("MastriniProvvisori", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Menu() As String
            Get
                Return ResourceManager.GetString("Menu", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NuovoDocAllegato() As String
            Get
                Return ResourceManager.GetString("NuovoDocAllegato", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PagamentiMassiviEntrata() As String
            Get
                Return ResourceManager.GetString("PagamentiMassiviEntrata", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PagamentiMassiviUscita() As String
            Get
                Return ResourceManager.GetString("PagamentiMassiviUscita", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PagamentiMassiviUscitaFileSepa() As String
            Get
                Return ResourceManager.GetString("PagamentiMassiviUscitaFileSepa", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParamAutorizBpUtente() As String
            Get
                Return ResourceManager.GetString("ParamAutorizBpUtente", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParamAutorizRaggrContiUtente() As String
            Get
                Return ResourceManager.GetString("ParamAutorizRaggrContiUtente", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Parametri() As String
            Get
                Return ResourceManager.GetString("Parametri", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriArchiviazione() As String
            Get
                Return ResourceManager.GetString("ParametriArchiviazione", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriAutorizzazioniBp() As String
            Get
                Return ResourceManager.GetString("ParametriAutorizzazioniBp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriControlli() As String
            Get
                Return ResourceManager.GetString("ParametriControlli", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriInvioRiepilogoFatturato() As String
            Get
                Return ResourceManager.GetString("ParametriInvioRiepilogoFatturato", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriLiquidazioneIvaDiGruppo() As String
            Get
                Return ResourceManager.GetString("ParametriLiquidazioneIvaDiGruppo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriOneriBancari() As String
            Get
                Return ResourceManager.GetString("ParametriOneriBancari", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriPagamentiMassivi() As String
            Get
                Return ResourceManager.GetString("ParametriPagamentiMassivi", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriRateiRisconti() As String
            Get
                Return ResourceManager.GetString("ParametriRateiRisconti", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriScansione() As String
            Get
                Return ResourceManager.GetString("ParametriScansione", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriServer() As String
            Get
                Return ResourceManager.GetString("ParametriServer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriServizi() As String
            Get
                Return ResourceManager.GetString("ParametriServizi", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriStampeFiscali() As String
            Get
                Return ResourceManager.GetString("ParametriStampeFiscali", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParametriTitle() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ParametriTitle", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ParametriTitleGoldenThread() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ParametriTitleGoldenThread", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ParametriTitleSapSignature() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ParametriTitleSapSignature", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ProspettoLeasing() As String
            Get
                Return ResourceManager.GetString("ProspettoLeasing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProspettoLeasingScadenze() As String
            Get
                Return ResourceManager.GetString("ProspettoLeasingScadenze", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProspettoRateiRisconti() As String
            Get
                Return ResourceManager.GetString("ProspettoRateiRisconti", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RateiRiscontiGeneraPN() As String
            Get
                Return ResourceManager.GetString("RateiRiscontiGeneraPN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RegistriIvaDefinizione() As String
            Get
                Return ResourceManager.GetString("RegistriIvaDefinizione", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RegistriIvaProgressivi() As String
            Get
                Return ResourceManager.GetString("RegistriIvaProgressivi", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RegistriIvaStampa() As String
            Get
                Return ResourceManager.GetString("RegistriIvaStampa", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportIvaDocumentiCollegati() As String
            Get
                Return ResourceManager.GetString("ReportIvaDocumentiCollegati", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RigaDocumentoUF() As String
            Get
                Return ResourceManager.GetString("RigaDocumentoUF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SceltaAttributi() As String
            Get
                Return ResourceManager.GetString("SceltaAttributi", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SceltaContiDaEscludere() As String
            Get
                Return ResourceManager.GetString("SceltaContiDaEscludere", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SceltaSerieNumerazione() As String
            Get
                Return ResourceManager.GetString("SceltaSerieNumerazione", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StampaConaiAcquisti() As String
            Get
                Return ResourceManager.GetString("StampaConaiAcquisti", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StampaMastriniContabili() As String
            Get
                Return ResourceManager.GetString("StampaMastriniContabili", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StampaRiepilogoPlafond() As String
            Get
                Return ResourceManager.GetString("StampaRiepilogoPlafond", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StampeLeasing() As String
            Get
                Return ResourceManager.GetString("StampeLeasing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TrasformazioneBozze() As String
            Get
                Return ResourceManager.GetString("TrasformazioneBozze", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TrasformazioneBozzeVerifica() As String
            Get
                Return ResourceManager.GetString("TrasformazioneBozzeVerifica", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
