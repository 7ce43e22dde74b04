''' <summary>
''' Attaches feature handlers to system forms as they load, choosing them by the form's FormTypeEx.
''' The methods here only construct each handler object and never store it, so whatever a handler
''' does must start in its constructor. The document forms share a pattern. The draft state is read
''' first. Then archive, row-update, accrual/deferral journal view and validation handlers are
''' built, and draft handling is added only for a new or loaded draft. Form types not listed get no
''' handlers.
''' </summary>
Friend Class CatchEventsHana
    Inherits CatchEvents

#Region "Metodi protetti"

    ''' <summary>
    ''' Dispatches on pVal.FormTypeEx and passes FormUID unchanged to each handler, so every handler
    ''' binds to this form instance.
    ''' </summary>
    Protected Overrides Sub OnBeforeSystemFormLoaded(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent)
        Select Case pVal.FormTypeEx
            Case "141"
                SetCatchersFatturaAcquisto(FormUID)
            Case "181"
                ' The draft state is read before any handler is built, so the same answer drives
                ' both conditions below. Example: with a loaded draft, the CONAI handler is
                ' skipped and draft handling is added even when NuovaBozza is False. With no draft
                ' and NuovaBozza False, the reverse holds: CONAI is added and draft handling is
                ' not.
                Dim bozzaCaricata As Boolean = ServiziFormSistema.IsBozzaCaricata(FormUID)
                Dim oArcDocs As New CatchArcDocs(FormUID)
                If Not bozzaCaricata Then
                    Dim oConaiDocs As New CatchConaiDocs(FormUID)
                End If
                ' NuovaBozza comes from the base class and is also passed to the draft handler, so
                ' the handler receives the same flag that chose to create it.
                If NuovaBozza Or bozzaCaricata Then
                    Dim oGestBozze As New CatchGestBozze(FormUID, NuovaBozza)
                End If
                ' Each document form gives the row-update handler its own DI object type: purchase
                ' credit notes here, invoices for 133 and credit notes for 179.
                Dim oAggiornaRiga As New CatchAggiornaRigaDocumento(FormUID, SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)
                Dim oPrimeNoteRR As New CatchVisualizzaPrimeNoteRateiRisconti(FormUID)
                Dim oValidazione As New CatchValidazioneDocumento(FormUID)
            Case "133"
                Dim bozzaCaricata As Boolean = ServiziFormSistema.IsBozzaCaricata(FormUID)
                Dim oArcDocs As New CatchArcDocs(FormUID)
                Dim oAggiornaRiga As New CatchAggiornaRigaDocumento(FormUID, SAPbobsCOM.BoObjectTypes.oInvoices)
                If NuovaBozza Or bozzaCaricata Then
                    Dim oGestBozze As New CatchGestBozze(FormUID, NuovaBozza)
                End If
                Dim oPrimeNoteRR As New CatchVisualizzaPrimeNoteRateiRisconti(FormUID)
                Dim oValidazione As New CatchValidazioneDocumento(FormUID)
            Case "179"
                Dim bozzaCaricata As Boolean = ServiziFormSistema.IsBozzaCaricata(FormUID)
                Dim oArcDocs As New CatchArcDocs(FormUID)
                Dim oAggiornaRiga As New CatchAggiornaRigaDocumento(FormUID, SAPbobsCOM.BoObjectTypes.oCreditNotes)
                If NuovaBozza Or bozzaCaricata Then
                    Dim oGestBozze As New CatchGestBozze(FormUID, NuovaBozza)
                End If
                Dim oPrimeNoteRR As New CatchVisualizzaPrimeNoteRateiRisconti(FormUID)
                Dim oValidazione As New CatchValidazioneDocumento(FormUID)
            Case "143"
                Dim oArcDocs As New CatchArcDocs(FormUID)
            Case "392"
                Dim oArcPrimaNota As New CatchArcPrimaNota(FormUID, False)
                Dim oDocCollegati As New CatchDocumentiCollegati(FormUID)
                Dim oPrimeNoteRR As New CatchVisualizzaPrimeNoteRateiRisconti(FormUID)
                Dim oValidazionePN As New CatchValidazionePrimaNota(FormUID)
            Case "47"
                Dim oReport As New frmReportFiscaleDichiarazione(FormUID)
                Dim oDocCollegati As New CatchReportFiscaleDichiarazioneDocumentiCollegati(FormUID)
            ' Two form types share the same report handler.
            Case "20251", "20252"
                Dim oReport As New frmReportAnalisiAcquisti(FormUID)
            Case "501"
                Dim oFrm As New frmContabilitaGenerale(FormUID)
            Case "185"
                Dim oBloccoIva As New CatchSeriesBloccoCodiciIva(FormUID)
                ' The per-user unlock handler is added only when the parameter that blocks journal
                ' entries by series group is enabled.
                If mdlMain.RingParams.Controlli.BloccaPrimaNotaPerGruppoSerie Then
                    Dim oSblocchi As New CatchSeriesSblocchiPerUtente(FormUID)
                End If
            Case "10000809"
                Dim oSaldo As New CatchSaldoContabile(FormUID)
            Case "604"
                Dim oMastrini As New CatchMastriniCriteriSelezione(FormUID)
            Case "254000029"
                Dim oComunicazione As New CatchComunicazioneOperazioniIvaReport(FormUID)
            Case "134"
                Dim oDichiarazioni As New CatchDichiarazioniIntentoBP(FormUID)
        End Select
    End Sub

#End Region

#Region "Metodi privati"

    ''' <summary>
    ''' Path for form 141, built like 181 but with the purchase invoice object type, plus a draft
    ''' help handler and a linked-documents handler; the "4" and "54" arguments are passed as given.
    ''' </summary>
    Private Sub SetCatchersFatturaAcquisto(ByVal formUID As String)
        Dim bozzaCaricata As Boolean = ServiziFormSistema.IsBozzaCaricata(formUID)
        Dim oArcDocs As New CatchArcDocs(formUID)
        Dim oHelpBozze As New CatchHelpBozze(formUID, SAPbobsCOM.BoObjectTypes.oPurchaseInvoices, "4", "54")
        If Not bozzaCaricata Then
            Dim oConaiDocs As New CatchConaiDocs(formUID)
        End If
        If NuovaBozza Or bozzaCaricata Then
            Dim oGestBozze As New CatchGestBozze(formUID, NuovaBozza)
        End If
        Dim oAggiornaRiga As New CatchAggiornaRigaDocumento(formUID, SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
        Dim oDocCollegati As New CatchDocumentiCollegati(formUID)
        Dim oPrimeNoteRR As New CatchVisualizzaPrimeNoteRateiRisconti(formUID)
        Dim oValidazione As New CatchValidazioneDocumento(formUID)
    End Sub

#End Region

End Class
