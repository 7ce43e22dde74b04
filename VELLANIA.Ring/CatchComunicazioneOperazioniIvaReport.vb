' Drives an SAP Business One report form whose matrix lists documents with an include checkbox per
' row, and offers three context-menu actions: uncheck documents whose excludable user field is
' already "Y", save the checkbox state back into that field, or run formal checks. The constructor
' binds the matrix and calls AddHandlers; the item event records each toggled row index in
' RigheModificate, which the save path consumes and clears and which the uncheck action and form
' close both consult first. Each menu action freezes the form, clicks the UID_cmdEsplodere item,
' takes a snapshot of the matrix through GetNetMatrix and walks its rows by column position. In
' the uncheck and save paths, journal-entry rows are skipped because they are not loaded as
' Documents.
Imports VELLANIA.Common
Imports PRINOFEN.Common

Partial Public Class CatchComunicazioneOperazioniIvaReport
#Region "Constants"
    ''' <summary>
    ''' Column UIDs of the report matrix; every column lookup below matches these against the matrix
    ''' column definitions, so they must equal the form's own item IDs.
    ''' </summary>
    Private Const UID_ColCodiceBP As String = "2540000001"
    Private Const UID_ColComprendi As String = "2540000031"
    Private Const UID_ColImportoBase As String = "2540000015"
    Private Const UID_ColPartitaIVA As String = "2540000005"
    Private Const UID_ColObjType As String = "2540000025"
    Private Const UID_ColDocEntry As String = "2540000027"
    Private Const UID_ColNomeBP As String = "2540000003"
    Private Const UID_ColDocNum As String = "2540000011"
    Private Const UID_ColDocDate As String = "2540000012"

    ''' <summary>
    ''' UID of the form item that EsplodiRighe clicks before every bulk operation.
    ''' </summary>
    Private Const UID_cmdEsplodere As String = "2540000006"

    ''' <summary>
    ''' The matrix item is found with the same UID string as the partner-name column.
    ''' </summary>
    Private UID_Mtx As String = UID_ColNomeBP

#End Region

#Region "Global Variables"
    ''' <summary>
    ''' Form and Mtx are fetched once in the constructor and used by every handler; FormUniqueID
    ''' filters application-wide events down to this form.
    ''' </summary>
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    Private Mtx As SAPbouiCOM.Matrix
    ''' <summary>
    ''' Shared by CreaProgressBar, StopProgressBar, the row loop in DeselezionaDocumentiEscludibili
    ''' and ClienteControllatoHandler; it is valid only between a create and a stop.
    ''' </summary>
    Private ProgBar As SAPbouiCOM.ProgressBar

    ''' <summary>
    ''' Filled from the company's AdminInfo during SetClass.
    ''' </summary>
    Private SeparatoreMigliaia As String = ""
    Private SeparatoreDecimali As String = ""

    ''' <summary>
    ''' Zero-based row indices (UI row minus one) of include checkboxes clicked since the last
    ''' committed save; kept free of duplicates and cleared only after a commit. While non-empty it
    ''' blocks the uncheck action and triggers a prompt on close.
    ''' </summary>
    Private RigheModificate As New List(Of Integer)

#End Region

#Region "Formmanager"
    Sub New(ByVal formUID As String)
        Try
            FormUniqueID = formUID
            Form = VELLANIA.[Common].AddOn.sboApp.Forms.Item(FormUniqueID)
            Form.Freeze(True)

            SetClass()
            Form.Freeze(False)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Controls are bound before AddHandlers so that Mtx is already set when the first event
    ''' arrives.
    ''' </summary>
    Private Sub SetClass()
        SetControls()
        SetUDSAndBind()
        AddHandlers()
        GetSeparatoreMigliaiaDecimali()
    End Sub
    Private Sub GetSeparatoreMigliaiaDecimali()
        Dim _adminInfo As SAPbobsCOM.AdminInfo = GetAdminInfo()
        SeparatoreMigliaia = _adminInfo.ThousandsSeparator
        SeparatoreDecimali = _adminInfo.DecimalSeparator
    End Sub
    Private Sub SetControls()
        Mtx = Form.Items.Item(UID_Mtx).Specific
    End Sub
    Private Sub SetUDSAndBind()
    End Sub
    ''' <summary>
    ''' Max is the visible matrix row count; each bulk action creates a fresh bar whose value starts
    ''' at zero.
    ''' </summary>
    Private Sub CreaProgressBar(max As Integer)
        ProgBar = sboApp.StatusBar.CreateProgressBar("Operazione in corso...", max, False)
        ProgBar.Value = 0
    End Sub
    ''' <summary>
    ''' Text and Stop are wrapped so a bar that is already stopped does not raise, and the COM
    ''' reference is released in every case.
    ''' </summary>
    Private Sub StopProgressBar()
        Try
            ProgBar.Text = ""
            ProgBar.Stop()
        Catch ex As Exception

        End Try
        AppFX.Utils.ComUtils.Release(ProgBar)
    End Sub
    ''' <summary>
    ''' Receives events for every form, so the first check returns unless the event belongs to this
    ''' form.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If Not pVal.FormUID = FormUniqueID Then Return

        If pVal.BeforeAction Then
            Select Case pVal.EventType

                Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                    ' Before the close happens, BubbleEvent takes the prompt's answer; False
                    ' cancels the close.
                    BubbleEvent = GestioneModificheNonSalvate()

            End Select
        Else
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                    ' Row 0 is the column header, so only data rows count; a row whose ObjType
                    ' cell is blank is not a document and is not tracked.
                    If (pVal.ColUID = UID_ColComprendi AndAlso pVal.Row <> 0) Then
                        Dim objType As String = CType(Mtx.GetCellSpecific(UID_ColObjType, pVal.Row), SAPbouiCOM.EditText).Value
                        If Not objType = "" Then
                            ' Stored zero-based to match nMtx.Rows indexing in
                            ' MemorizzaFlagEscludibile: clicking UI row 5 stores 4.
                            Dim index As Integer = pVal.Row - 1
                            If Not RigheModificate.Contains(index) Then RigheModificate.Add(index)
                        End If
                    End If

                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    ' On unload the handlers are detached, ending this object's subscription to
                    ' application events.
                    RemoveHandlers()
            End Select
        End If
    End Sub
    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
    End Sub
    ''' <summary>
    ''' Entries are added only for a right-click on the form background (empty ItemUID) before the
    ''' menu opens, and removed again once the click has been processed.
    ''' </summary>
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID <> FormUniqueID Then Return

        Try
            If eventInfo.BeforeAction Then
                If eventInfo.ItemUID = "" Then
                    CreaMenuContestuale()
                End If
            Else
                RimuoviMenuContestuale()
            End If

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString)
        End Try
    End Sub
    Private Sub CreaMenuContestuale()
        Dim oMenu As SAPbouiCOM.MenuItem

        ' Entries are attached under the application menu with UID 1280, at positions 1 to 3.
        oMenu = sboApp.Menus.Item("1280")


        AddOn.AggiungiMenu(oMenu, mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_DESELEZIONA_DOC_ESCLUDIBILI, "Deseleziona documenti escludibili", SAPbouiCOM.BoMenuType.mt_STRING, 1, UIContext.PathIconaRing)
        AddOn.AggiungiMenu(oMenu, mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_MEMORIZZA_FLAG_ESCLUDIBILE, "Memorizza escludibilità", SAPbouiCOM.BoMenuType.mt_STRING, 2, UIContext.PathIconaRing)
        AddOn.AggiungiMenu(oMenu, mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_ESEGUI_CONTROLLI_FORMALI, "Esegui controlli formali", SAPbouiCOM.BoMenuType.mt_STRING, 3, UIContext.PathIconaRing)

    End Sub
    Private Sub RimuoviMenuContestuale()
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_DESELEZIONA_DOC_ESCLUDIBILI)
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_MEMORIZZA_FLAG_ESCLUDIBILE)
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_ESEGUI_CONTROLLI_FORMALI)

    End Sub
    ''' <summary>
    ''' Menu events are application-wide; acting only when this form is selected and only after the
    ''' action keeps the entries from running against another open report.
    ''' </summary>
    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Try
            If Form.Selected Then
                If Not pVal.BeforeAction Then
                    Dim codiceMenu As String = pVal.MenuUID
                    Select Case codiceMenu
                        Case mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_DESELEZIONA_DOC_ESCLUDIBILI
                            Manage_DeselezionaDocumentiEscludibili_Click()

                        Case mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_MEMORIZZA_FLAG_ESCLUDIBILE
                            Manage_MemorizzaFlagEscludibile_Click()

                        Case mdlCostantiUtente.UID_MY_MENU_COMUNICAZIONI_IVA_ESEGUI_CONTROLLI_FORMALI
                            Manage_EseguiControlliFormali_Click()

                    End Select
                End If
            End If

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking this item is the first step of every bulk action, so rows are always read in the
    ''' state the click produces.
    ''' </summary>
    Protected Sub EsplodiRighe()
        Form.Items.Item(UID_cmdEsplodere).Click(SAPbouiCOM.BoCellClickType.ct_Regular)
    End Sub
#End Region

#Region "Eventi Form"
    Private Sub Manage_DeselezionaDocumentiEscludibili_Click()
        ' Unchecking compares against each document's stored flag, so pending toggles must be
        ' saved first or they would be checked against values not yet written.
        If RigheModificate.Any Then
            sboApp.MessageBox("Esistono documenti con escludibilità non memorizzata," & vbNewLine &
                              "prima di effettuare l'operazione eseguire la memorizzazione.")
            Return
        End If

        StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        CreaProgressBar(Mtx.RowCount)

        ' Freeze is lifted in Finally so the form redraws even after an error.
        Form.Freeze(True)
        Try

            EsplodiRighe()

            DeselezionaDocumentiEscludibili()

            StopProgressBar()
            StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            StopProgressBar()
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        Finally
            Form.Freeze(False)
        End Try
    End Sub
    ''' <summary>
    ''' Walks a snapshot of the matrix and loads the document behind each included row; if its
    ''' excludable user field is "Y", the matching live checkbox is unchecked. Column positions stay
    ''' 0 when a UID is not found.
    ''' </summary>
    Private Sub DeselezionaDocumentiEscludibili()
        Dim nMtx As XmlStructure.Matrix = Common.Servizi.ServiziMatrix.GetNetMatrix(Mtx)

        ' One-based UI row that follows the snapshot row being read; it assumes snapshot rows and
        ' UI rows line up one to one, so it must advance on every iteration, skipped ones
        ' included.
        Dim row As Integer = 1

        Dim oDoc As SAPbobsCOM.Documents = Nothing
        Dim count As String
        Dim colIndex_Comprendi, colIndex_ObjType, colIndex_DocEntry As Integer
        For i = 0 To nMtx.ColumnsInfo.Length - 1
            If nMtx.ColumnsInfo(i).UniqueID = UID_ColComprendi Then
                colIndex_Comprendi = i
            End If
            If nMtx.ColumnsInfo(i).UniqueID = UID_ColObjType Then
                colIndex_ObjType = i
            End If
            If nMtx.ColumnsInfo(i).UniqueID = UID_ColDocEntry Then
                colIndex_DocEntry = i
            End If
        Next

        count = CStr(nMtx.Rows.Count)

        For Each nRow In nMtx.Rows
            If Not nRow.Columns.Item(colIndex_ObjType).Value = "" AndAlso
                    nRow.Columns.Item(colIndex_Comprendi).Value = "Y" Then

                ' Journal entries cannot be loaded as Documents, so they advance the row counter
                ' and the bar and move on; Continue skips the shared increment below, so row grows
                ' by exactly one either way.
                Dim objType As SAPbobsCOM.BoObjectTypes = CInt(nRow.Columns.Item(colIndex_ObjType).Value)
                If objType = SAPbobsCOM.BoObjectTypes.oJournalEntries Then
                    row += 1
                    ProgBar.Value += 1
                    Continue For
                End If

                Dim docEntry As Integer = nRow.Columns.Item(colIndex_DocEntry).Value

                ' A new business object per row, released after use to free the COM reference.
                oDoc = Company.GetBusinessObject(objType)

                Dim isDocFound = oDoc.GetByKey(docEntry)

                If isDocFound Then
                    Dim flagEscludibile = CStr(oDoc.UserFields.Fields.Item("U_BRABENEX_ESCLSPESOM").Value)

                    If flagEscludibile = "Y" Then
                        ' The checkbox is changed directly, not through RigheModificate, so this
                        ' action leaves no pending save.
                        CType(Mtx.Columns.Item(UID_ColComprendi).Cells.Item(row).Specific, SAPbouiCOM.CheckBox).Checked = False
                    End If
                End If
                AppFX.Utils.ComUtils.Release(oDoc)

            End If
            row += 1

            ProgBar.Value += 1

            ' The label refreshes every 50 rows: after the 49th row, row becomes 50 and the text
            ' reads "50/" plus the total.
            If (row Mod 50 = 0) Then
                ProgBar.Text = CStr(row) & "/" & count
            End If
        Next
    End Sub

    Private Sub Manage_MemorizzaFlagEscludibile_Click()

        StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

        Form.Freeze(True)
        Try

            EsplodiRighe()

            MemorizzaFlagEscludibile()

            StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        Finally
            Form.Freeze(False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the inverse of each toggled row's include checkbox into the document's excludable
    ''' user field: "N" in the matrix stores "Y", any other value stores "N". All updates share one
    ''' transaction, so a single failure rolls back every document and leaves RigheModificate
    ''' untouched for a retry.
    ''' </summary>
    Private Sub MemorizzaFlagEscludibile()
        Dim nMtx As XmlStructure.Matrix = Common.Servizi.ServiziMatrix.GetNetMatrix(Mtx)

        Dim oDoc As SAPbobsCOM.Documents = Nothing
        Dim flagEscludibile As String
        Dim colIndex_Comprendi, colIndex_ObjType, colIndex_DocEntry As Integer
        If RigheModificate.Any Then

            For i = 0 To nMtx.ColumnsInfo.Length - 1
                If nMtx.ColumnsInfo(i).UniqueID = UID_ColComprendi Then
                    colIndex_Comprendi = i
                End If
                If nMtx.ColumnsInfo(i).UniqueID = UID_ColObjType Then
                    colIndex_ObjType = i
                End If
                If nMtx.ColumnsInfo(i).UniqueID = UID_ColDocEntry Then
                    colIndex_DocEntry = i
                End If
            Next

            ' The transaction opens only when there is something to save; with no toggled rows the
            ' method does nothing.
            Company.StartTransaction()

            Dim retVal As Integer
            Try
                For Each index As Integer In RigheModificate
                    ' index was stored as UI row minus one, so it addresses the same row in the
                    ' zero-based snapshot.
                    Dim objType As SAPbobsCOM.BoObjectTypes = CInt(nMtx.Rows(index).Columns.Item(colIndex_ObjType).Value)
                    If objType = SAPbobsCOM.BoObjectTypes.oJournalEntries Then
                        Continue For
                    End If
                    ' The key passed to GetByKey is read from the DocEntry column.
                    Dim DocNum As Integer = CInt(nMtx.Rows(index).Columns.Item(colIndex_DocEntry).Value)

                    oDoc = Company.GetBusinessObject(objType)
                    Dim esiste = oDoc.GetByKey(DocNum)

                    If esiste Then

                        flagEscludibile = nMtx.Rows(index).Columns.Item(colIndex_Comprendi).Value

                        oDoc.UserFields.Fields.Item("U_BRABENEX_ESCLSPESOM").Value = IIf(flagEscludibile = "N", "Y", "N")
                        retVal = oDoc.Update()

                        ' A non-zero return means the update failed; throwing hands control to the
                        ' rollback below.
                        If Not retVal = 0 Then _
                             Throw New ApplicationException(Company.GetLastErrorCode() & " " & Company.GetLastErrorDescription())

                    Else
                        ' A missing document aborts the whole save rather than being skipped.
                        Throw New ApplicationException(String.Format("Documento con tipo {0} e DocEntry {1} non trovato.", objType, DocNum))
                    End If

                Next
                If (Company.InTransaction) Then Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)

                ' Cleared only after commit, so GestioneModificheNonSalvate can tell whether the
                ' save succeeded.
                RigheModificate.Clear()

            Catch ex As Exception
                ' Rethrown so the caller reports the error; the click handler catches it, so a
                ' failed save shows a message instead of propagating further.
                If (Company.InTransaction) Then Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                Throw
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Decides whether the form may close: True when nothing is pending or the user declines to
    ''' save, False on cancel, on any other button, or when a requested save failed.
    ''' </summary>
    Private Function GestioneModificheNonSalvate() As Boolean
        If RigheModificate.Any Then
            ' MessageBox returns the one-based index of the pressed button: 1 Si, 2 No, 3 Annulla.
            Dim msgRes As Integer = sboApp.MessageBox("Esistono documenti con escludibilità non memorizzata," & vbNewLine &
                                                      "si desidera effettuare la memorizzazione?", 3, "Si", "No", "Annulla")

            Select Case msgRes
                Case 1
                    'Si
                    Manage_MemorizzaFlagEscludibile_Click()

                    ' The click handler swallows errors, so success is judged by whether the
                    ' pending list was emptied.
                    Return Not RigheModificate.Any
                Case 2
                    'No
                    Return True
                Case 3
                    'Annulla
                    Return False
                Case Else
                    Return False
            End Select
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs the formal checks on every included document row; the bar is driven by the
    ''' ClienteControllato event, subscribed before the work and removed in Finally so repeated runs
    ''' do not stack handlers.
    ''' </summary>
    Private Sub Manage_EseguiControlliFormali_Click()
        Dim nessunaAnomalia As Boolean
        StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

        CreaProgressBar(Mtx.RowCount)

        Form.Freeze(True)
        AddHandler ServiziSpesometro.ClienteControllato, AddressOf ClienteControllatoHandler
        Try
            EsplodiRighe()

            Dim anomalie = BuildDtoAnomalieFromMatrix()
            If (anomalie.Any) Then
                ' The bar is stopped before the anomalies window opens.
                StopProgressBar()
                MostraAnomalie(anomalie)
            Else
                nessunaAnomalia = True
            End If

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString)
        Finally
            RemoveHandler ServiziSpesometro.ClienteControllato, AddressOf ClienteControllatoHandler
            StopProgressBar()
            Form.Freeze(False)
        End Try
        ' The success message is shown after the form is unfrozen, and only when the check ran
        ' without error and found nothing.
        If nessunaAnomalia Then
            StatusBarMsg("Nessuna anomalia riscontrata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
        End If
    End Sub
    ''' <summary>
    ''' Builds one BO.Documento per row whose include cell is "Y" and whose ObjType is not blank,
    ''' then delegates to ServiziSpesometro.EseguiControlliFormali. Unlike the other actions,
    ''' journal-entry rows are included here.
    ''' </summary>
    Private Function BuildDtoAnomalieFromMatrix() As IList(Of BO.DtoAnomaliaSpesometro)
        Dim nMtx As XmlStructure.Matrix = Common.Servizi.ServiziMatrix.GetNetMatrix(Mtx)

        Dim indiceColonnaComprendi As Integer = nMtx.GetColIndexByUniqueID(UID_ColComprendi)
        Dim indiceColonnaCodiceCliente As Integer = nMtx.GetColIndexByUniqueID(UID_ColCodiceBP)
        Dim indiceColonnaNomeCliente As Integer = nMtx.GetColIndexByUniqueID(UID_ColNomeBP)
        Dim indiceColonnaObjType As Integer = nMtx.GetColIndexByUniqueID(UID_ColObjType)
        Dim indiceColonnaDocEntry As Integer = nMtx.GetColIndexByUniqueID(UID_ColDocEntry)
        Dim indiceColonnaDocNum As Integer = nMtx.GetColIndexByUniqueID(UID_ColDocNum)
        Dim indiceColonnaDocDate As Integer = nMtx.GetColIndexByUniqueID(UID_ColDocDate)

        ' Partner code and name carry forward: a row with a blank code inherits the last non-blank
        ' one above it, so if row 1 has code C1 and rows 2 and 3 are blank, all three documents
        ' get C1.
        Dim CodiceCliente As String = String.Empty
        Dim NomeCliente As String = String.Empty

        Dim docToCheck As New List(Of BO.Documento)
        For Each RigaMatrice As XmlStructure.MatrixRow In nMtx.Rows
            If Not String.IsNullOrWhiteSpace(RigaMatrice.Columns.Item(indiceColonnaCodiceCliente).Value) Then
                CodiceCliente = RigaMatrice.Columns.Item(indiceColonnaCodiceCliente).Value
                NomeCliente = RigaMatrice.Columns.Item(indiceColonnaNomeCliente).Value
            End If
            If RigaMatrice.Columns.Item(indiceColonnaComprendi).Value = "Y" AndAlso
                    Not RigaMatrice.Columns.Item(indiceColonnaObjType).Value = "" Then
                Dim doc As New BO.Documento
                doc.CardCode = CodiceCliente
                doc.CardName = NomeCliente
                doc.ObjectType = RigaMatrice.Columns.Item(indiceColonnaObjType).Value
                doc.DocEntry = RigaMatrice.Columns.Item(indiceColonnaDocEntry).Value
                ' The first three characters of the DocNum cell are dropped, so "ABC123" yields
                ' "123"; a value shorter than three characters makes Substring throw.
                doc.DocNum = RigaMatrice.Columns.Item(indiceColonnaDocNum).Value.Substring(3)
                docToCheck.Add(doc)
            End If
        Next

        Return ServiziSpesometro.EseguiControlliFormali(docToCheck)
    End Function
    Private Sub MostraAnomalie(anomalie As IList(Of BO.DtoAnomaliaSpesometro))

        ' The anomalies are shown in a separate form, and this form stays open.
        Dim form2 As New frmElencoAnomalieSpesometro(anomalie)
        form2.Show()
    End Sub
    ''' <summary>
    ''' progress counts the partners checked so far and conteggioClienti their total, both as passed
    ''' by the event.
    ''' </summary>
    Private Sub ClienteControllatoHandler(progress As Integer, conteggioClienti As Integer)

        ' Every run creates a new bar with Mtx.RowCount, so Maximum is set to the client count
        ' whenever it differs.
        If ProgBar.Maximum <> conteggioClienti Then
            ProgBar.Maximum = conteggioClienti
        End If
        ProgBar.Value = progress

        ' Text is set on the first partner and on every 50th (1, 50, 100...), so the label is not
        ' rewritten on every event.
        If progress = 1 OrElse progress Mod 50 = 0 Then
            ProgBar.Text = "Controlli formali in corso... " & progress & "/" & conteggioClienti
        End If
    End Sub
#End Region

#Region "cfl"

#End Region

#Region "DTO Class"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Reads the administration settings, separators included, through the company service of the
    ''' connected Company.
    ''' </summary>
    Private Function GetAdminInfo() As SAPbobsCOM.AdminInfo
        Return Company.GetCompanyService().GetAdminInfo()
    End Function

#End Region

End Class
