''' <summary>
''' Holds the string identifiers that the add-on uses for its menu entries, form types and
''' permission keys, each built with String.Format around the fixed prefix "BRABENEX". Menu IDs take
''' the form "mnuBRABENEX_&lt;tail&gt;", form types "BRABENEX_&lt;tail&gt;", and permission keys
''' "BRABENEX_&lt;NAME&gt;_&lt;code&gt;", and a few of them embed AddonInfo.Name. The fields are
''' Public but neither Const nor ReadOnly. Their initializers run once, when the module's fields are
''' initialized, and each value keeps what was computed then unless code assigns a new one. A change
''' to AddonInfo.Name after that point does not rebuild any of them.
''' </summary>
Friend Module mdlCostantiUtente

#Region "UID Menu"

    ''' <summary>
    ''' The four selection entries, up to UID_MY_MENU_SEPARATORE, use fixed tails only, so they are
    ''' the same for every add-on name. The first gives "mnuBRABENEX_SelAll". Each menu ID in this
    ''' module must stay distinct from all the others, since two equal strings could not be told
    ''' apart.
    ''' </summary>
    Public UID_MY_MENU_SELECTALL As String = String.Format("mnu{0}_SelAll", "BRABENEX")
    Public UID_MY_MENU_DESELECTALL As String = String.Format("mnu{0}_DeselAll", "BRABENEX")
    Public UID_MY_MENU_INVERTSELECTION As String = String.Format("mnu{0}_InvertSel", "BRABENEX")
    Public UID_MY_MENU_SEPARATORE As String = String.Format("mnu{0}_Separatore", "BRABENEX")

#Region "Tab Archivi"
    ''' <summary>
    ''' Menu IDs put "mnu" before the prefix. A menu and a form type with the same tail
    ''' therefore stay distinct strings, e.g. "mnuBRABENEX_ProRatRis" and "BRABENEX_ProRatRis".
    ''' </summary>
    Public UID_MY_MENU_ARCHVISDOC1 As String = String.Format("mnu{0}_VisDoc1", "BRABENEX")
    ''' <summary>
    ''' This differs from the entry above only in its final digit: "mnuBRABENEX_VisDoc2" against
    ''' "mnuBRABENEX_VisDoc1".
    ''' </summary>
    Public UID_MY_MENU_ARCHVISDOC2 As String = String.Format("mnu{0}_VisDoc2", "BRABENEX")
    ''' <summary>
    ''' The text "mnuBRABENEX_Arch" begins this ID and the next four (ArchGeAll, ArchNuovoAll,
    ''' ArchSalvaAll, ArchDocNoAll), so a prefix test on it matches five entries. It does not match
    ''' the VisDoc entries above.
    ''' </summary>
    Public UID_MY_MENU_ARCHMAIN As String = String.Format("mnu{0}_ArchMain", "BRABENEX")
    Public UID_MY_MENU_ARCHGEALL As String = String.Format("mnu{0}_ArchGeAll", "BRABENEX")
    Public UID_MY_MENU_ARCHNUOVOALL As String = String.Format("mnu{0}_ArchNuovoAll", "BRABENEX")
    Public UID_MY_MENU_ARCHSALVAALL As String = String.Format("mnu{0}_ArchSalvaAll", "BRABENEX")
    Public UID_MY_MENU_ARCHDOCNOALL As String = String.Format("mnu{0}_ArchDocNoAll", "BRABENEX")
    Public UID_MY_MENU_RIEPFATT As String = String.Format("mnu{0}_RiepFatt", "BRABENEX")
    ''' <summary>
    ''' The copy and paste settings entries form a pair: "mnuBRABENEX_CopySettings" and
    ''' "mnuBRABENEX_PasteSettings".
    ''' </summary>
    Public UID_MY_MENU_COPYSETTINGS As String = String.Format("mnu{0}_CopySettings", "BRABENEX")
    Public UID_MY_MENU_PASTESETTINGS As String = String.Format("mnu{0}_PasteSettings", "BRABENEX")
    Public UID_MY_MENU_FILTRIAGGIUNTIVI As String = String.Format("mnu{0}_FiltriAggiunt", "BRABENEX")
    Public UID_MY_MENU_BLOCCOIVAPERSERIE As String = String.Format("mnu{0}_BloccoIvaPerSerie", "BRABENEX")
    ''' <summary>
    ''' This ID is also the start of the five that follow, so a prefix test on
    ''' "mnuBRABENEX_DistintaPM" matches six entries, from Genera through Sblocca. It does not match
    ''' "mnuBRABENEX_SbloccaPagamento".
    ''' </summary>
    Public UID_MY_MENU_DISTINTAPM As String = String.Format("mnu{0}_DistintaPM", "BRABENEX")
    Public UID_MY_MENU_DISTINTAPM_GENERA As String = String.Format("mnu{0}_DistintaPM_Genera", "BRABENEX")
    Public UID_MY_MENU_DISTINTAPM_ELIMINA As String = String.Format("mnu{0}_DistintaPM_Elimina", "BRABENEX")
    Public UID_MY_MENU_DISTINTAPM_RIMUOVIRATE As String = String.Format("mnu{0}_DistintaPM_RimuoviRate", "BRABENEX")
    Public UID_MY_MENU_DISTINTAPM_AGGIUNGIRATE As String = String.Format("mnu{0}_DistintaPM_AggiungiRate", "BRABENEX")
    Public UID_MY_MENU_DISTINTAPM_SBLOCCA As String = String.Format("mnu{0}_DistintaPM_Sblocca", "BRABENEX")
    Public UID_MY_MENU_SBLOCCA_PAGAMENTO As String = String.Format("mnu{0}_SbloccaPagamento", "BRABENEX")
    ''' <summary>
    ''' The tail is written "SbloccASeriePrimaNota", with a capital A after "Sblocc". Any exact,
    ''' case-sensitive comparison against this ID must use that same casing.
    ''' </summary>
    Public UID_MY_MENU_SBLOCCA_SERIE_PRIMA_NOTA As String = String.Format("mnu{0}_SbloccASeriePrimaNota", "BRABENEX")
    Public UID_MY_MENU_REPORT_MASTRINI_CONTABILI As String = String.Format("mnu{0}_RptMastriniContabili", "BRABENEX")
    ''' <summary>
    ''' The constant name omits "REPORT", but the string is the provisional ledger report entry,
    ''' "mnuBRABENEX_RptMastriniProvvisori". It is a different ID from both
    ''' "RptMastriniContabili" and UID_MY_MENU_STAMPA_MASTRINI_CONTABILI
    ''' ("mnuBRABENEX_MastrCont").
    ''' </summary>
    Public UID_MY_MENU_MASTRINI_PROVVISORI As String = String.Format("mnu{0}_RptMastriniProvvisori", "BRABENEX")
    ''' <summary>
    ''' The tail spells out "RptOperazioniIva", while the three VAT communication entries further
    ''' down use "RptOperazIva". A prefix test on "mnuBRABENEX_RptOperazIva" therefore matches those
    ''' three but not this one.
    ''' </summary>
    Public UID_MY_MENU_COMUNICAZIONI_IVA_COMPRENDI As String = String.Format("mnu{0}_RptOperazioniIvaComprendi", "BRABENEX")
    Public UID_MY_MENU_AGGIORNA_RIGA_DOCUMENTO As String = String.Format("mnu{0}_AggiornaRigaDocumento", "BRABENEX")
    ''' <summary>
    ''' "mnuBRABENEX_DocLink" begins this ID and the next three: Visualizza, CollegaNuovo and
    ''' ReportIva.
    ''' </summary>
    Public UID_MY_MENU_DOCLINKMAIN As String = String.Format("mnu{0}_DocLinkMain", "BRABENEX")
    Public UID_MY_MENU_DOCLINKVISUALIZZA As String = String.Format("mnu{0}_DocLinkVisualizza", "BRABENEX")
    Public UID_MY_MENU_DOCLINKCOLLEGANUOVO As String = String.Format("mnu{0}_DocLinkCollegaNuovo", "BRABENEX")
    Public UID_MY_MENU_DOCLINKREPORTIVA As String = String.Format("mnu{0}_DocLinkReportIva", "BRABENEX")
    Public UID_MY_MENU_COMUNICAZIONI_IVA_DESELEZIONA_DOC_ESCLUDIBILI As String = String.Format("mnu{0}_RptOperazIvaDeselDocEsc", "BRABENEX")
    Public UID_MY_MENU_COMUNICAZIONI_IVA_MEMORIZZA_FLAG_ESCLUDIBILE As String = String.Format("mnu{0}_RptOperazIvaMemFlgEsclu", "BRABENEX")
    Public UID_MY_MENU_COMUNICAZIONI_IVA_ESEGUI_CONTROLLI_FORMALI As String = String.Format("mnu{0}_RptOperazIvaControForma", "BRABENEX")
    ''' <summary>
    ''' "mnuBRABENEX_ContrLeaRinomina" and "mnuBRABENEX_ContrLeas", defined further down, share the
    ''' prefix "mnuBRABENEX_ContrLea". A prefix test of that length matches both.
    ''' </summary>
    Public UID_MY_MENU_CONTRATTO_LEASING_RINOMINA As String = String.Format("mnu{0}_ContrLeaRinomina", "BRABENEX")
    ''' <summary>
    ''' The XML export and import entries differ only in "Esporta" and "Importa".
    ''' </summary>
    Public UID_MY_MENU_ESPORTA_XML As String = String.Format("mnu{0}_EsportaXml", "BRABENEX")
    Public UID_MY_MENU_IMPORTA_XML As String = String.Format("mnu{0}_ImportaXml", "BRABENEX")
    ''' <summary>
    ''' The tail "DichIntBP" is also used by FORM_TYPE_DICHIARAZIONI_INTENTO_BP, so the two strings
    ''' differ only by the leading "mnu".
    ''' </summary>
    Public UID_MY_MENU_DICHIARAZIONI_INTENTO_BP As String = String.Format("mnu{0}_DichIntBP", "BRABENEX")
    Public UID_MY_MENU_VISUALIZZA_PN_RATEO_RISCONTO As String = String.Format("mnu{0}_VisPNRatRis", "BRABENEX")

#End Region

    ''' <summary>
    ''' Only this entry, the administration, parameter and license entries embed AddonInfo.Name.
    ''' With a name of "Abc", this gives "mnuBRABENEX_Abc" and the next one
    ''' "mnuBRABENEX_AmminAbc".
    ''' </summary>
    Public UID_MY_MENU_ADDON As String = String.Format("mnu{0}_{1}", "BRABENEX", AddonInfo.Name)
    ''' <summary>
    ''' With an empty add-on name this gives just "mnuBRABENEX_Ammin", and UID_MY_MENU_ADDON above
    ''' gives "mnuBRABENEX_".
    ''' </summary>
    Public UID_MY_MENU_AMMINISTRAZIONE As String = String.Format("mnu{0}_Ammin{1}", "BRABENEX", AddonInfo.Name)
    ''' <summary>
    ''' The menu uses "Param" and the matching form type uses "Parametr". With a name of "Abc" these
    ''' give "mnuBRABENEX_ParamAbc" and "BRABENEX_ParametrAbc".
    ''' </summary>
    Public UID_MY_MENU_PARAMETRI As String = String.Format("mnu{0}_Param{1}", "BRABENEX", AddonInfo.Name)
    Public UID_MY_MENU_PARAUTORIZBPUTENTE As String = String.Format("mnu{0}_ParAutBp", "BRABENEX")
    ''' <summary>
    ''' This shares the tail "AttributiAll" with FORM_TYPE_ATTRIBUTI_ALLEGATO:
    ''' "mnuBRABENEX_AttributiAll" against "BRABENEX_AttributiAll".
    ''' </summary>
    Public UID_MY_MENU_TAB_ATTRIBUTI_ALLEGATI As String = String.Format("mnu{0}_AttributiAll", "BRABENEX")
    ''' <summary>
    ''' The outgoing and incoming bulk payment entries differ only in "Usc" and "Ent" (see
    ''' UID_MY_MENU_PAG_MASSIVI_ENTRATA). Their form types use the longer "PagMassiv" stem instead.
    ''' </summary>
    Public UID_MY_MENU_PAG_MASSIVI_USCITA As String = String.Format("mnu{0}_PagMaUsc", "BRABENEX")
    ''' <summary>
    ''' The menu tails for the VAT registers put the action first (DefRegIva, ProgrRegIva,
    ''' StampaRegIva). The matching form types put "RegIva" first (RegIvaDef, RegIvaProgr,
    ''' RegIvaStampa).
    ''' </summary>
    Public UID_MY_MENU_REG_IVA_DEF As String = String.Format("mnu{0}_DefRegIva", "BRABENEX")
    Public UID_MY_MENU_REG_IVA_PROGR As String = String.Format("mnu{0}_ProgrRegIva", "BRABENEX")
    Public UID_MY_MENU_REG_IVA_STAMPA As String = String.Format("mnu{0}_StampaRegIva", "BRABENEX")
    Public UID_MY_MENU_LIQUIDAZIONE_IVA As String = String.Format("mnu{0}_LiquidIva", "BRABENEX")
    Public UID_MY_MENU_PAR_AUT_RAG_CONT_UTENTE As String = String.Format("mnu{0}_PaAuRaCnt", "BRABENEX")
    ''' <summary>
    ''' The four draft entries share "mnuBRABENEX_Bozza". The bulk transformation entry that follows
    ''' uses "TrasformazioneBozze" and does not start with that text.
    ''' </summary>
    Public UID_MY_MENU_BOZZE_NUOVA_FATT_VEND As String = String.Format("mnu{0}_BozzaFatturaVendita", "BRABENEX")
    Public UID_MY_MENU_BOZZE_NUOVA_NOTA_CREDITO_VEND As String = String.Format("mnu{0}_BozzaNotaCreditoVendita", "BRABENEX")
    Public UID_MY_MENU_BOZZE_NUOVA_FATT_FORN As String = String.Format("mnu{0}_BozzaFatturaFornitore", "BRABENEX")
    Public UID_MY_MENU_BOZZE_NUOVA_NOTA_CREDITO_FORN As String = String.Format("mnu{0}_BozzaNotaCreditoFornitore", "BRABENEX")
    Public UID_MY_MENU_BOZZE_TRASF_MASSIVA As String = String.Format("mnu{0}_TrasformazioneBozze", "BRABENEX")
    Public UID_MY_MENU_STAMPA_RIEPILOGO_PLAFOND As String = String.Format("mnu{0}_RiPlafond", "BRABENEX")
    Public UID_MY_MENU_STAMPA_MASTRINI_CONTABILI As String = String.Format("mnu{0}_MastrCont", "BRABENEX")
    Public UID_MY_MENU_PROSPETTO_RATEI_RISCONTI As String = String.Format("mnu{0}_ProRatRis", "BRABENEX")
    ''' <summary>
    ''' The journal entries read "ProgrGioBol" and "StampaGioBol", the reverse order of their form
    ''' types "GioBolProgr" and "GioBolStampa".
    ''' </summary>
    Public UID_MY_MENU_GIO_BOL_PROGR As String = String.Format("mnu{0}_ProgrGioBol", "BRABENEX")
    Public UID_MY_MENU_GIO_BOL_STAMPA As String = String.Format("mnu{0}_StampaGioBol", "BRABENEX")
    Public UID_MY_MENU_PAG_MASSIVI_ENTRATA As String = String.Format("mnu{0}_PagMaEnt", "BRABENEX")
    ''' <summary>
    ''' The license entry also varies with the add-on name: a name of "Abc" gives
    ''' "mnuBRABENEX_LicUtAbc".
    ''' </summary>
    Public UID_MY_MENU_GESTIONE_LICENZA As String = String.Format("mnu{0}_LicUt{1}", "BRABENEX", AddonInfo.Name)
    Public UID_MY_MENU_CONTRATTI_LEASING As String = String.Format("mnu{0}_ContrLeas", "BRABENEX")
    Public UID_MY_MENU_PROSPETTO_LEASING As String = String.Format("mnu{0}_ProspLeas", "BRABENEX")
    Public UID_MY_MENU_PROSPETTO_SCADENZE_LEASING As String = String.Format("mnu{0}_PrLeasScad", "BRABENEX")
    Public UID_MY_MENU_STAMPE_LEASING As String = String.Format("mnu{0}_StampeLeas", "BRABENEX")
    ''' <summary>
    ''' The tail "ComuLiqIva" is also the tail of FORM_TYPE_COMUNICAZIONE_LIQUIDAZIONE_IVA, so
    ''' "mnuBRABENEX_ComuLiqIva" and "BRABENEX_ComuLiqIva" differ only by "mnu".
    ''' </summary>
    Public UID_MY_MENU_COMUNICAZIONE_LIQUIDAZIONE_IVA As String = String.Format("mnu{0}_ComuLiqIva", "BRABENEX")
    Public UID_MY_MENU_STAMPA_CONAI_ACQUISTI As String = String.Format("mnu{0}_RptConaiAcq", "BRABENEX")

#Region "Menu Help"
    ''' <summary>
    ''' The four help entries use fixed tails and do not depend on the add-on name, e.g.
    ''' "mnuBRABENEX_Knowbase".
    ''' </summary>
    Public UID_MY_MENU_HELP_KNOWLEDGE_BASE As String = String.Format("mnu{0}_Knowbase", "BRABENEX")
    Public UID_MY_MENU_HELP_DOWNLOAD_MANUALE As String = String.Format("mnu{0}_DownManu", "BRABENEX")
    Public UID_MY_MENU_HELP_APRI_TICKET As String = String.Format("mnu{0}_ApriTicket", "BRABENEX")
    Public UID_MY_MENU_HELP_ABOUT As String = String.Format("mnu{0}_About", "BRABENEX")
#End Region

#End Region

#Region "Tipi Form"

    ''' <summary>
    ''' This is the only form type that depends on the add-on name, e.g. "BRABENEX_ParametrAbc"
    ''' for a name of "Abc". Every other form type is a fixed string.
    ''' </summary>
    Public FORM_TYPE_PARAMETRIZZAZIONE As String = String.Format("{0}_Parametr{1}", "BRABENEX", AddonInfo.Name)
    ''' <summary>
    ''' From here on, each form type is "BRABENEX_" plus a fixed tail, e.g. "BRABENEX_ParAutoBpUte".
    ''' None starts with "mnu", so none can equal a menu ID above.
    ''' </summary>
    Public FORM_TYPE_PARAM_AUTORIZ_BP_UTENTE As String = String.Format("{0}_ParAutoBpUte", "BRABENEX")
    Public FORM_TYPE_FILTRI_AGGIUNTIVI As String = String.Format("{0}_FiltriAggiuntivi", "BRABENEX")
    Public FORM_TYPE_BLOCCHI_IVA_PER_SERIE As String = String.Format("{0}_BlocIvaSerie", "BRABENEX")
    Public FORM_TYPE_ATTRIBUTI_ALLEGATO As String = String.Format("{0}_AttributiAll", "BRABENEX")
    Public FORM_TYPE_SCELTA_ATTRIBUTI As String = String.Format("{0}_SceltaAttrib", "BRABENEX")
    Public FORM_TYPE_PAGAMENTI_MASSIVI_USCITA As String = String.Format("{0}_PagMassivUsc", "BRABENEX")
    Public FORM_TYPE_REGISTRI_IVA_DEFINIZIONE As String = String.Format("{0}_RegIvaDef", "BRABENEX")
    Public FORM_TYPE_REGISTRI_IVA_PROGRESSIVI As String = String.Format("{0}_RegIvaProgr", "BRABENEX")
    Public FORM_TYPE_REGISTRI_IVA_STAMPA As String = String.Format("{0}_RegIvaStampa", "BRABENEX")
    Public FORM_TYPE_LIQUIDAZIONE_IVA As String = String.Format("{0}_LiquidazIva", "BRABENEX")
    ''' <summary>
    ''' No menu ID in this module carries the tail "AnteprimaStampa".
    ''' </summary>
    Public FORM_TYPE_ANTEPRIMA_STAMPA As String = String.Format("{0}_AnteprimaStampa", "BRABENEX")
    Public FORM_TYPE_PARAM_AUTORIZ_RAGG_CONTI_UTENTE As String = String.Format("{0}_PaAuRaCntUte", "BRABENEX")
    ''' <summary>
    ''' The draft transformation form and its verification form use different stems, "TrasfBozze"
    ''' and "TrasBozVer", so neither is a prefix of the other.
    ''' </summary>
    Public FORM_TYPE_TRASFORMAZIONE_BOZZE As String = String.Format("{0}_TrasfBozze", "BRABENEX")
    Public FORM_TYPE_TRASFORMAZIONE_BOZZE_VERIFICA As String = String.Format("{0}_TrasBozVer", "BRABENEX")
    Public FORM_TYPE_STAMPA_RIEPILOGO_PLAFOND As String = String.Format("{0}_StRiepPlaf", "BRABENEX")
    Public FORM_TYPE_STAMPA_MASTRINI_CONTABILI As String = String.Format("{0}_StMastrCont", "BRABENEX")
    Public FORM_TYPE_STAMPA_MASTRINI_PROVVISORI As String = String.Format("{0}_MastrProvvi", "BRABENEX")
    Public FORM_TYPE_AGGIORNA_RIGA_DOCUMENTO As String = String.Format("{0}_AggRigaDoc", "BRABENEX")
    Public FORM_TYPE_PROSPETTO_RATEI_RISCONTI As String = String.Format("{0}_ProRatRis", "BRABENEX")
    Public FORM_TYPE_GIORNALE_BOLLATO_PROGRESSIVI As String = String.Format("{0}_GioBolProgr", "BRABENEX")
    Public FORM_TYPE_GIORNALE_BOLLATO_STAMPA As String = String.Format("{0}_GioBolStampa", "BRABENEX")
    Public FORM_TYPE_REPORT_IVA_DOCUMENTI_COLLEGATI As String = String.Format("{0}_RptIvaDoLink", "BRABENEX")
    Public FORM_TYPE_RATEI_RISCONTI_GENERA_PN As String = String.Format("{0}_RatRisGenePN", "BRABENEX")
    Public FORM_TYPE_PAGAMENTI_MASSIVI_ENTRATA As String = String.Format("{0}_PagMassivEnt", "BRABENEX")
    Public FORM_TYPE_GESTIONE_LICENZA As String = String.Format("{0}_GestLicenza", "BRABENEX")
    Public FORM_TYPE_CONTRATTO_LEASING As String = String.Format("{0}_ContLeasing", "BRABENEX")
    Public FORM_TYPE_PROSPETTO_LEASING As String = String.Format("{0}_ProLeasing", "BRABENEX")
    Public FORM_TYPE_PROSPETTO_SCADENZE_LEASING As String = String.Format("{0}_ProLeasSca", "BRABENEX")
    Public FORM_TYPE_GENERA_PRIMA_NOTA_PROVVISORIE As String = String.Format("{0}_GenPnProvv", "BRABENEX")
    Public FORM_TYPE_COMUNICAZIONE_LIQUIDAZIONE_IVA As String = String.Format("{0}_ComuLiqIva", "BRABENEX")
    Public FORM_TYPE_DICHIARAZIONI_INTENTO_BP As String = String.Format("{0}_DichIntBP", "BRABENEX")
    Public FORM_TYPE_STAMPA_CONAI_ACQUISTI As String = String.Format("{0}_StConaiAcq", "BRABENEX")
    ''' <summary>
    ''' "BRABENEX_PagMaUscSepa" uses the short "PagMaUsc" stem of the outgoing payments menu tail,
    ''' not the "PagMassivUsc" stem of the outgoing payments form type.
    ''' </summary>
    Public FORM_TYPE_PAGAMENTI_MASSIVI_USCITA_FILE_SEPA As String = String.Format("{0}_PagMaUscSepa", "BRABENEX")
    Public FORM_TYPE_DB_RESET As String = String.Format("{0}_DbReset", "BRABENEX")
    ''' <summary>
    ''' The F24 form and the group liquidation forms share "BRABENEX_LiqIva", so a prefix test on it
    ''' matches LiqIvaF24 and LiqIvaGrp but not ParLiqIvaGrp.
    ''' </summary>
    Public FORM_TYPE_LIQUIDAZIONE_IVA_CREA_FILE_F24 As String = String.Format("{0}_LiqIvaF24", "BRABENEX")
    Public FORM_TYPE_SCELTA_SERIE_NUMERAZIONE As String = String.Format("{0}_ScelSerNum", "BRABENEX")
    Public FORM_TYPE_SCELTA_CONTI_DA_ESCLUDERE As String = String.Format("{0}_ScelContEscl", "BRABENEX")
    Public FORM_TYPE_LIQUIDAZIONE_IVA_DI_GRUPPO As String = String.Format("{0}_LiqIvaGrp", "BRABENEX")
    Public FORM_TYPE_PARAMETRI_LIQUIDAZIONE_IVA_DI_GRUPPO As String = String.Format("{0}_ParLiqIvaGrp", "BRABENEX")

#End Region

#Region "UID Autorizzazioni"
    'UID_MY_AUTOR_RING USATO NEI STUB DEL PRELIEVO_CONSEGNE E ORDINE_COLLEGATI
    Public UID_MY_AUTOR_RING As String = String.Format("{0}_{1}", "BRABENEX", AddonInfo.Name.ToUpper)
    ''' <summary>
    ''' Each permission key is the base key above plus "_" and a seven-character code, with the
    ''' add-on name upper-cased. With a name of "Abc", the base is "BRABENEX_ABC" and this key
    ''' is "BRABENEX_ABC_CRFAENT". Every key here therefore begins with the base key text. Two
    ''' entries given the same code would produce the same key, and some codes differ by a
    ''' single letter (PAMASUS, PAMASUR).
    ''' </summary>
    Public UID_MY_AUTOR_CREA_FATTURE_ENTRATA As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "CRFAENT")
    ''' <summary>
    ''' The initializers that call ToUpper run on AddonInfo.Name directly. If the name is Nothing,
    ''' String.Format in the menu entries would insert an empty string, but ToUpper throws instead,
    ''' and an exception in the module's field initializers fails its type initialization.
    ''' </summary>
    Public UID_MY_AUTOR_AMMINISTRAZIONE As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "AMMINIS")
    ''' <summary>
    ''' ToUpper with no argument applies the current culture's casing rules. The upper-cased name in
    ''' every permission key therefore follows the culture in force when the module initializes.
    ''' </summary>
    Public UID_MY_AUTOR_PARAM_BP_UTENTE As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "AUTBPUT")
    Public UID_MY_AUTOR_CONTABILITA As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "CONTABI")
    Public UID_MY_AUTOR_BLOCCHI_IVA_PER_SERIE As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "BLOIVAS")
    Public UID_MY_AUTOR_TABELLE As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "TABELLE")
    Public UID_MY_AUTOR_TABS_ARCHIVIAZIONE As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "TABARCH")
    Public UID_MY_AUTOR_TAB_ATTR_ALL As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "TABATAL")
    Public UID_MY_AUTOR_PARAM_RAGG_CONTI_UTENTE As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "AUTRCUT")
    ''' <summary>
    ''' "CRFAVEN" and "CRFAENT" of UID_MY_AUTOR_CREA_FATTURE_ENTRATA differ in their last three
    ''' letters. Both keys share "BRABENEX_&lt;NAME&gt;_CRFA".
    ''' </summary>
    Public UID_MY_AUTOR_CREA_FATTURE_VENDITA As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "CRFAVEN")
    ''' <summary>
    ''' The code "BAN_PAG" itself contains an underscore. With a name of "Abc", splitting
    ''' "BRABENEX_ABC_BAN_PAG" on "_" gives four parts, not the three that the other keys give.
    ''' </summary>
    Public UID_MY_AUTOR_BANCHE_PAGAMENTI As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "BAN_PAG")
    Public UID_MY_AUTOR_PAGAMENTI_MASSIVI_USCITA As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "PAMASUS")
    ''' <summary>
    ''' This code and the one above share "PAMASU", so "BRABENEX_ABC_PAMASU" is a prefix of both
    ''' keys for a name of "Abc".
    ''' </summary>
    Public UID_MY_AUTOR_PAGAMENTI_MASSIVI_USCITA_REGISTRAZIONE As String = String.Format("{0}_{1}_{2}", "BRABENEX", AddonInfo.Name.ToUpper, "PAMASUR")

#End Region

End Module
