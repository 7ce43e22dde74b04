' Routes SAP Business One UI events for the add-on through one object, whose constructor attaches
' the handlers. Application events stop or restart the add-on. Menu events have two phases: before
' the action, prefixed custom entries are blocked for non-superusers; after it, the chosen custom
' form opens. Before a system form loads, catcher objects are attached to it according to its form
' type. The NuovaBozza field links the menu handler to the form-load handler, so the draft menus
' rely on the form-load event arriving while ActivateMenuItem is still running.
Imports SAPbouiCOM
Imports VELLANIA.Common.AddOn

Partial Friend Class CatchEvents

    ''' <summary>
    ''' True only inside the draft-menu branch, between the assignment and its Finally. The
    ''' form-load code reads it to decide whether to attach CatchGestBozze and passes it on as that
    ''' catcher's second argument.
    ''' </summary>
    Protected NuovaBozza As Boolean

    ''' <summary>
    ''' Event routing starts as soon as an instance is built, because the constructor calls
    ''' AddHandlers.
    ''' </summary>
    Sub New()
        AddHandlers()
    End Sub

    ''' <summary>
    ''' On shutdown the handlers are removed first and the add-on is stopped after. A company or
    ''' language change restarts the add-on. Every other application event is ignored.
    ''' </summary>
    Private Sub SBO_Application_AppEvent(EventType As BoAppEventTypes)
        Select Case EventType
            Case BoAppEventTypes.aet_ShutDown
                RemoveHandlers()
                StopAddOn()
                Exit Select

            Case BoAppEventTypes.aet_CompanyChanged, BoAppEventTypes.aet_LanguageChanged
                RestartAddOn()

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' BeforeAction True is the gate phase, which can cancel the click through BubbleEvent.
    ''' BeforeAction False is the dispatch phase, which opens forms and runs commands.
    ''' </summary>
    Private Sub SBO_Application_MenuEvent(ByRef pVal As MenuEvent, ByRef BubbleEvent As Boolean)
        If pVal.BeforeAction Then
            'blocco voci di menu custom Ring da utenti non con diritti superuser
            Try
                ' The menu caption is upper-cased and matched with Like against the prefix
                ' pattern, so any caption that starts with that text, in any letter case, is
                ' cancelled for a non-superuser. If the lookup or the check throws, the Catch
                ' swallows the error, BubbleEvent keeps its incoming value and the action goes
                ' ahead.
                If sboApp.Menus.Item(pVal.MenuUID).String.ToUpper Like "BRABENEX*" AndAlso Not LoggedAsSuperUser(mdlMain.Company.UserSignature) Then
                    BubbleEvent = False
                    sboApp.MessageBox("Utente non abilitato, necessari diritti di superuser.")
                End If
            Catch ex As Exception
                'niente
            End Try
        Else
            'PER VISUALIZZAZIONE DATI
            Select Case pVal.MenuUID
                ' Each click builds and shows a new form instance, so repeated clicks can open
                ' several copies.
                Case UID_MY_MENU_PARAMETRI
                    Dim oFrm As New frmParametri()
                    oFrm.Show()

                Case UID_MY_MENU_GESTIONE_LICENZA
                    ' The licence form checks for superuser again here and reports a refusal in
                    ' the status bar, not in a message box.
                    If LoggedAsSuperUser(mdlMain.Company.UserSignature) Then
                        Dim oFrm As New frmGestioneLicenza()
                        oFrm.Show()
                    Else
                        StatusBarMsg("Utente non abilitato, necessari diritti di superuser.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    End If

                Case UID_MY_MENU_PARAUTORIZBPUTENTE
                    Dim oFrm As New frmParamAutorizBpUtente()
                    oFrm.Show()

                Case UID_MY_MENU_PAR_AUT_RAG_CONT_UTENTE
                    Dim oFrm As New frmParamAutorizRaggrContiUtente()
                    oFrm.Show()

                Case UID_MY_MENU_TAB_ATTRIBUTI_ALLEGATI
                    Dim oFrm As New frmAttributiAllegato()
                    oFrm.Show()

                Case UID_MY_MENU_PAG_MASSIVI_USCITA
                    Dim oFrm As New frmPagamentiMassiviUscita()
                    oFrm.Show()

                Case UID_MY_MENU_REG_IVA_DEF
                    Dim oFrm As New frmRegistriIvaDefinizione()
                    oFrm.Show()

                Case UID_MY_MENU_REG_IVA_PROGR
                    Dim oFrm As New frmRegistriIvaProgressivi()
                    oFrm.Show()

                Case UID_MY_MENU_REG_IVA_STAMPA
                    Dim oFrm As New frmRegistriIvaStampa()
                    oFrm.Show()

                Case UID_MY_MENU_LIQUIDAZIONE_IVA
                    Dim oFrm As New frmLiquidazioneIVA()
                    oFrm.Show()

                Case UID_MY_MENU_COMUNICAZIONE_LIQUIDAZIONE_IVA
                    Dim oFrm As New frmComunicazioneLiquidazioneIva()
                    oFrm.Show()

                Case UID_MY_MENU_STAMPA_RIEPILOGO_PLAFOND
                    Dim oFrm As New frmStampaRiepilogoPlafond()
                    oFrm.Show()

                Case UID_MY_MENU_STAMPA_MASTRINI_CONTABILI
                    Dim oFrm As New frmStampaMastriniContabili()
                    oFrm.Show()

                ' The four draft entries do not open a custom form. Each one activates a fixed
                ' standard menu ID, and NuovaBozza is held True for the whole call.
                Case UID_MY_MENU_BOZZE_NUOVA_FATT_VEND, UID_MY_MENU_BOZZE_NUOVA_NOTA_CREDITO_VEND, UID_MY_MENU_BOZZE_NUOVA_FATT_FORN, UID_MY_MENU_BOZZE_NUOVA_NOTA_CREDITO_FORN
                    Try
                        NuovaBozza = True

                        Select Case pVal.MenuUID
                            Case UID_MY_MENU_BOZZE_NUOVA_FATT_VEND
                                sboApp.ActivateMenuItem("2053")
                            Case UID_MY_MENU_BOZZE_NUOVA_NOTA_CREDITO_VEND
                                sboApp.ActivateMenuItem("2055")
                            Case UID_MY_MENU_BOZZE_NUOVA_FATT_FORN
                                sboApp.ActivateMenuItem("2308")
                            Case UID_MY_MENU_BOZZE_NUOVA_NOTA_CREDITO_FORN
                                sboApp.ActivateMenuItem("2309")
                        End Select

                    Catch ex As Exception
                        Throw 'throw per evitare che lo stato di NuovaBozza rimanga inizializzato al valore sbagliato
                    Finally
                        ' Finally runs both on success and after the rethrow, so the flag always
                        ' returns to False once ActivateMenuItem ends.
                        NuovaBozza = False
                    End Try

                Case UID_MY_MENU_BOZZE_TRASF_MASSIVA
                    Dim oFrm As New frmTrasformazioneBozze()
                    oFrm.Show()

                Case UID_MY_MENU_PROSPETTO_RATEI_RISCONTI
                    Dim oFrm As New frmProspettoRateiRisconti()
                    oFrm.Show()

                Case UID_MY_MENU_GIO_BOL_PROGR
                    Dim oFrm As New frmGiornaleBollatoProgressivi()
                    oFrm.Show()

                Case UID_MY_MENU_GIO_BOL_STAMPA
                    Dim oFrm As New frmGiornaleBollatoStampa()
                    oFrm.Show()

                Case UID_MY_MENU_PAG_MASSIVI_ENTRATA
                    Dim oFrm As New frmPagamentiMassiviEntrata()
                    oFrm.Show()

                Case UID_MY_MENU_CONTRATTI_LEASING
                    Dim oFrm As New frmContrattoLeasing()
                    oFrm.Show()

                Case UID_MY_MENU_PROSPETTO_LEASING
                    Dim oFrm As New frmProspettoLeasing()
                    oFrm.Show()

                Case UID_MY_MENU_PROSPETTO_SCADENZE_LEASING
                    Dim oFrm As New frmProspettoLeasingScadenze()
                    oFrm.Show()

                Case UID_MY_MENU_STAMPE_LEASING
                    Dim oFrm As New frmStampeLeasing()
                    oFrm.Show()

                Case UID_MY_MENU_STAMPA_CONAI_ACQUISTI
                    Dim oFrm As New frmStampaConaiAcquisti()
                    oFrm.Show()

                ' The help entries open web pages through OpenWebLink, so a failure becomes a
                ' status-bar error instead of an exception.
                Case UID_MY_MENU_HELP_KNOWLEDGE_BASE
                    OpenWebLink("http://www.knowledgebase.vendor.example/?avada_portfolio=add-on-ring-per-sap-knowledgebase")
                Case UID_MY_MENU_HELP_DOWNLOAD_MANUALE
                    OpenWebLink("http://www.vendor.example/download/Add-On%20Ring/Manuale_Ring.pdf")
                Case UID_MY_MENU_HELP_APRI_TICKET
                    OpenWebLink("http://www.knowledgebase.vendor.example/?page_id=13831")
                Case UID_MY_MENU_HELP_ABOUT
                    ' Shows the product version of the running WinForms application and
                    ' AddonInfo.DbVersion, for example "DB ver. 1073".
                    sboApp.MessageBox($"Ring ver. {System.Windows.Forms.Application.ProductVersion}{vbCrLf}DB ver. {AddonInfo.DbVersion}")

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Only before-action form-load events are routed. After-load events and all other item events
    ''' are ignored here.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.EventType = BoEventTypes.et_FORM_LOAD AndAlso pVal.BeforeAction Then
            OnBeforeSystemFormLoaded(FormUID, pVal)
        End If
    End Sub

    ''' <summary>
    ''' Protected and Overridable, so a derived class can add form types or replace the mapping. The
    ''' catcher locals are never used again after they are built, so whatever each catcher does for
    ''' the form must begin in its constructor.
    ''' </summary>
    Protected Overridable Sub OnBeforeSystemFormLoaded(formUID As String, ByRef pVal As ItemEvent)
        'definizione catcher per i form custom sul database standard
        Select Case pVal.FormTypeEx
            Case "141"
                SetCatchersFatturaAcquisto(formUID)

            Case "181"
                ' The draft state is read before any catcher is built, and it decides two catchers
                ' below.
                Dim formBozzaCaricata As Boolean = ServiziFormSistema.IsBozzaCaricata(formUID)

                Dim oArcDocs As New CatchArcDocs(formUID)

                ' CatchConaiDocs is attached only when the form does not hold a loaded draft.
                If Not formBozzaCaricata Then
                    Dim oConaiDocs As New CatchConaiDocs(formUID)
                End If

                ' Example: a form opened from a draft menu has NuovaBozza True and gets
                ' CatchGestBozze(formUID, True). A form reopening an existing draft has NuovaBozza
                ' False and formBozzaCaricata True, so it gets the catcher with False. A plain
                ' document gets no catcher.
                If NuovaBozza Or formBozzaCaricata Then
                    Dim oGestBozze As New CatchGestBozze(formUID, NuovaBozza)
                End If

                ' The object type passed here depends on the form. Form 181 gets
                ' oPurchaseCreditNotes, 133 gets oInvoices, 179 gets oCreditNotes, and 141 gets
                ' oPurchaseInvoices in SetCatchersFatturaAcquisto.
                Dim oAggiornaRiga As New CatchAggiornaRigaDocumento(formUID, SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)

                Dim oRateiRisconti As New CatchVisualizzaPrimeNoteRateiRisconti(formUID)

                Dim oValidazione As New CatchValidazioneDocumento(formUID)

            Case "65301"
                Dim oArcDocs As New CatchArcDocs(formUID)

            Case "133"
                Dim formBozzaCaricata As Boolean = ServiziFormSistema.IsBozzaCaricata(formUID)

                Dim oArcDocs As New CatchArcDocs(formUID)
                Dim oAggiornaRiga As New CatchAggiornaRigaDocumento(formUID, SAPbobsCOM.BoObjectTypes.oInvoices)
                If NuovaBozza Or formBozzaCaricata Then
                    Dim oGestBozze As New CatchGestBozze(formUID, NuovaBozza)
                End If
                Dim oRateiRisconti As New CatchVisualizzaPrimeNoteRateiRisconti(formUID)
                Dim oValidazione As New CatchValidazioneDocumento(formUID)

            Case "179"
                Dim formBozzaCaricata As Boolean = ServiziFormSistema.IsBozzaCaricata(formUID)

                Dim oArcDocs As New CatchArcDocs(formUID)
                Dim oAggiornaRiga As New CatchAggiornaRigaDocumento(formUID, SAPbobsCOM.BoObjectTypes.oCreditNotes)
                If NuovaBozza Or formBozzaCaricata Then
                    Dim oGestBozze As New CatchGestBozze(formUID, NuovaBozza)
                End If
                Dim oRateiRisconti As New CatchVisualizzaPrimeNoteRateiRisconti(formUID)
                Dim oValidazione As New CatchValidazioneDocumento(formUID)

            Case "143"
                Dim oArcDocs As New CatchArcDocs(formUID)
            Case "392"
                ' Unlike the document forms, this form gets CatchArcPrimaNota with a False flag
                ' instead of CatchArcDocs.
                Dim oArcPrimaNota As New CatchArcPrimaNota(formUID, False)
                Dim oDocumentiCollegati As New CatchDocumentiCollegati(formUID)
                Dim oRateiRisconti As New CatchVisualizzaPrimeNoteRateiRisconti(formUID)
                Dim oValidazione As New CatchValidazionePrimaNota(formUID)

            Case "47"
                ' These frm classes are built with the system form's UID and are not opened with
                ' Show.
                Dim oFrm As New frmReportFiscaleDichiarazione(formUID)
                Dim oDocumentiCollegati As New CatchReportFiscaleDichiarazioneDocumentiCollegati(formUID)

            Case "20251", "20252"
                Dim oFrm As New frmReportAnalisiAcquisti(formUID)
                Dim oAutorUtente As New CatchAutorUtenteRaggrPianoConti(formUID)

            Case "501"
                Dim oFrm As New frmContabilitaGenerale(formUID)

            Case "20233"
                Dim oFrm As New frmReportFatturatoGruppi(formUID)

            Case "426"
                Dim oFrm As New frmGestPagUscita(formUID)
                Dim oOneriBancari As New CatchPagamentiOneriBancari(formUID, CatchPagamentiOneriBancari.EnDirezionePagamento.Uscita)

            Case "185"
                Dim oBloccoCodiciIva As New CatchSeriesBloccoCodiciIva(formUID)
                ' The VAT-code block catcher is always attached. The per-user unlock catcher is
                ' attached only when the BloccaPrimaNotaPerGruppoSerie parameter is enabled.
                If mdlMain.RingParams.Controlli.BloccaPrimaNotaPerGruppoSerie Then
                    Dim oSblocchiPerUtente As New CatchSeriesSblocchiPerUtente(formUID)
                End If

            Case "164", "163"
                ' Both form types share one catcher with the same fixed "12" argument.
                Dim oReportFinanziari As New CatchReportFinanziariGriglia(formUID, "12")

            Case "167"
                ' The decision uses sboApp.Forms.ActiveForm, not a lookup by formUID. The catcher
                ' is attached only when IsReportAnnuale returns True.
                If CatchBilancioVerificaGriglia.IsReportAnnuale(sboApp.Forms.ActiveForm) Then
                    Dim oBilancioVerifica As New CatchBilancioVerificaGriglia(formUID)
                End If

            Case "170"
                Dim oOneriBancari As New CatchPagamentiOneriBancari(formUID, CatchPagamentiOneriBancari.EnDirezionePagamento.Entrata)

            Case "373"
                Dim oDiffCambi As New CatchDiffCambiDettaglio(formUID)

            Case "10000809"
                Dim oSaldoContabile As New CatchSaldoContabile(formUID)

            Case "604"
                Dim oMastrini As New CatchMastriniCriteriSelezione(formUID)

            Case "254000029"
                Dim oComunicazione As New CatchComunicazioneOperazioniIvaReport(formUID)

            ' This form type is matched but nothing is done, which is the same result as a type
            ' that is not listed.
            Case "1520000100"

            Case "134"
                Dim oDichiarazioniIntento As New CatchDichiarazioniIntentoBP(formUID)

        End Select
    End Sub

    ''' <summary>
    ''' Fullest catcher set, used for form type 141. The draft state is read once at the start and
    ''' decides both CatchConaiDocs and CatchGestBozze, as in the other document forms.
    ''' </summary>
    Private Sub SetCatchersFatturaAcquisto(formUID As String)
        Dim formBozzaCaricata As Boolean = ServiziFormSistema.IsBozzaCaricata(formUID)

        Dim oArcDocs As New CatchArcDocs(formUID)

        ' CatchHelpBozze is attached only on this form, with the purchase-invoice object type and
        ' the fixed codes "4" and "54".
        Dim oHelpBozze As New CatchHelpBozze(formUID, SAPbobsCOM.BoObjectTypes.oPurchaseInvoices, "4", "54")

        If Not formBozzaCaricata Then
            Dim oConaiDocs As New CatchConaiDocs(formUID)
        End If

        If NuovaBozza Or formBozzaCaricata Then
            Dim oGestBozze As New CatchGestBozze(formUID, NuovaBozza)
        End If

        Dim oServiziDocumenti As New CatchServiziDocumenti(formUID)

        Dim oAggiornaRiga As New CatchAggiornaRigaDocumento(formUID, SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)

        Dim oDocumentiCollegati As New CatchDocumentiCollegati(formUID)

        ' The compensation catcher is attached only when FunzioneAbilitata returns True at the
        ' moment the form loads.
        If ServiziCompensazioneContiAcquisti.FunzioneAbilitata() Then
            Dim oCompensazione As New CatchCreaPrimaNotaCompensazioneContiAcquisti(formUID)
        End If

        Dim oRateiRisconti As New CatchVisualizzaPrimeNoteRateiRisconti(formUID)

        Dim oValidazione As New CatchValidazioneDocumento(formUID)

    End Sub

    ''' <summary>
    ''' Process.Start hands the address to the shell, which opens it with the default handler. Any
    ''' exception is shown as a short error in the status bar and is not rethrown, so the menu
    ''' handler keeps running.
    ''' </summary>
    Private Sub OpenWebLink(address As String)
        Try
            Process.Start(address)
        Catch ex As Exception
            StatusBarMsg(ex.Message, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
        End Try
    End Sub
End Class
