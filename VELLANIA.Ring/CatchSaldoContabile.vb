' Extends a SAP Business One form that filters by an account code, an optional posting-date range
' and an open-items checkbox. It adds two context-menu entries: a Crystal Reports ledger report
' and a view of ledgers with provisional postings. SetControls binds the native items by UID.
' Right-click events add the entries under menu 1280 and remove them again. The menu handler reads
' the current filter values and passes them to ServiziMastriniContabili. Form unload removes the
' application handlers.
Imports VELLANIA.Common
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class CatchSaldoContabile

    ''' <summary>
    ''' UIDs of items on the native form; they must match its layout or Items.Item fails in
    ''' SetControls.
    ''' </summary>
    Private Const UID_txtCodice = "7"
    Private Const UID_chkDataRegistrazione = "15"
    Private Const UID_txtDataDa = "17"
    Private Const UID_txtDataA = "480000064"
    Private Const UID_chkSoloPartiteAperte = "10"

    Private txtCodice As SAPbouiCOM.EditText
    Private chkDataRegistrazione As SAPbouiCOM.CheckBox
    Private txtDataDa As SAPbouiCOM.EditText
    Private txtDataA As SAPbouiCOM.EditText
    Private chkSoloPartiteAperte As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String


    Sub New(ByVal formUID As String)
        Try
            Me.FormUniqueID = formUID

            Me.Form = AddOn.sboApp.Forms.Item(Me.FormUniqueID)
            Me.Form.Freeze(True)
            ' The inner Finally unfreezes the form even when SetForm throws, before the outer
            ' Catch logs the error.
            Try
                SetForm()
            Finally
                Me.Form.Freeze(False)
            End Try
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        AddHandlers()
    End Sub

    Private Sub SetControls()
        ' Specific returns the item's control object, which is assigned to the typed field by
        ' implicit conversion.
        txtCodice = Form.Items.Item(UID_txtCodice).Specific
        chkDataRegistrazione = Form.Items.Item(UID_chkDataRegistrazione).Specific
        txtDataDa = Form.Items.Item(UID_txtDataDa).Specific
        txtDataA = Form.Items.Item(UID_txtDataA).Specific
        chkSoloPartiteAperte = Form.Items.Item(UID_chkSoloPartiteAperte).Specific

    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = Me.FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveHandlers()
            End Select
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID = Me.FormUniqueID Then
            Try
                ' A before-action right-click on the form background adds the entries; any other
                ' right-click event on this form, including the after-action one, removes them.
                If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = "" Then
                    CreaMenuContestuale()
                Else
                    RimuoviMenuContestuale()
                End If
            Catch ex As Exception
                Common.Servizi.ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    Private Sub CreaMenuContestuale()
        Dim menu = AddOn.sboApp.Menus.Item("1280").SubMenus
        ' The entries are placed at positions 1 and 2 of menu 1280's submenus.
        menu.Add(mdlCostantiUtente.UID_MY_MENU_REPORT_MASTRINI_CONTABILI, "Report mastrini contabili", SAPbouiCOM.BoMenuType.mt_STRING, 1)
        menu.Add(mdlCostantiUtente.UID_MY_MENU_MASTRINI_PROVVISORI, "Mastrini con registrazioni provvisorie", SAPbouiCOM.BoMenuType.mt_STRING, 2)

    End Sub

    Private Sub RimuoviMenuContestuale()
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_REPORT_MASTRINI_CONTABILI)
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_MASTRINI_PROVVISORI)
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Try
            ' Runs after the action and only for the active form.
            If Me.Form.Selected AndAlso Not pVal.BeforeAction Then
                Select Case pVal.MenuUID
                    Case mdlCostantiUtente.UID_MY_MENU_REPORT_MASTRINI_CONTABILI
                        AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                        Me.Stampa()
                        AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

                    Case mdlCostantiUtente.UID_MY_MENU_MASTRINI_PROVVISORI
                        AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                        ' No success message here, because the called method sets its own success
                        ' or "no data" message.
                        Me.VisualizzaMastriniConRegistrazioniProvvisorie()
                End Select
            End If
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try
    End Sub

    Private Sub Stampa()
        Dim rpt As ReportDocument
        ' Defaults are 1900-01-01 and an open-ended end date (Nothing). They stay in use when the
        ' date checkbox is off or a field is blank; for example, checked with only the start
        ' filled gives that date up to no limit.
        Dim dtDataDa As New Date(1900, 1, 1)
        Dim dtDataA As New Nullable(Of Date)
        If Me.chkDataRegistrazione.Checked Then
            If Me.txtDataDa.String <> "" Then
                dtDataDa = AddOn.StringToDate(Me.txtDataDa.String)
            End If
            If Me.txtDataA.String <> "" Then
                dtDataA = AddOn.StringToDate(Me.txtDataA.String)
            End If
        End If
        ' The same code is passed as both the lower and upper bound, so the report covers just
        ' that one code.
        rpt = ServiziMastriniContabili.GetReport(Me.txtCodice.Value, Me.txtCodice.Value, dtDataDa, dtDataA, Me.chkSoloPartiteAperte.Checked, True, New List(Of Integer))
        Me.StampaMastrini(rpt, "Mastrini contabili")
    End Sub

    Private Sub StampaMastrini(rpt As ReportDocument, titolo As String)
        ' The report is shown in the preview window under the given title.
        Common.UI.ServiziAnteprimaStampa.MostraReport(rpt, titolo)
    End Sub

    Private Sub VisualizzaMastriniConRegistrazioniProvvisorie()
        Dim filtri As New BO.FiltriOpzioniMastriniProvvisori
        filtri.AnalizzaBP = True
        ' The BP range is collapsed to the single code typed in the form.
        filtri.DaCodiceBP = Me.txtCodice.Value
        filtri.ACodiceBP = Me.txtCodice.Value
        If Me.chkDataRegistrazione.Checked Then
            filtri.FiltroDataRegistrazione = True
            If Me.txtDataDa.String <> "" Then
                ' An opening balance is requested only when a start date exists, calculated from
                ' the BP ledger balances.
                filtri.MostraSaldoDiApertura = True
                filtri.TipoCalcoloSaldoApertura = BO.FiltriOpzioniMastriniProvvisori.EnTipoCalcoloSaldoApertura.SaldiContabiliBP
                filtri.DataRegistrazioneDa = AddOn.StringToDate(Me.txtDataDa.String)
            End If
            If Me.txtDataA.String <> "" Then
                filtri.DataRegistrazioneA = AddOn.StringToDate(Me.txtDataA.String)
            End If
        End If
        Dim dati As IList(Of BO.DtoMastriniProvvisoriDettaglio) = ServiziMastriniContabili.GetMastriniProvvisori(filtri)
        ' When nothing is found, a warning is shown and the form is not opened.
        If dati.Count = 0 Then
            Common.AddOn.StatusBarMsg("Nessun dato da visualizzare.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Exit Sub
        End If
        ' The retrieved rows are handed to the provisional-ledger form, which is then shown.
        Dim frm As New frmMastriniProvvisori(dati)
        frm.Show()
        Common.AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
    End Sub


End Class
