' Adds a context menu entry to the row headers of a document form's item or service matrix, which
' opens frmAggiornaRigaDocumento to edit one line's user fields and then writes the result back.
' The constructor binds to the form by unique ID and caches both matrices. The right-click handler
' records the clicked row and shows or removes the entry, and the menu handler builds or loads a
' Documents object and opens the edit form on it. When that form raises OkPremuto, a saved
' document (OK or update mode) is written to the database; otherwise the values are copied into
' the matrix cells of the unsaved document.
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.DAL
Imports PRINOFEN.Common.AppFX

Partial Public Class CatchAggiornaRigaDocumento

#Region "Dichiarazioni"

    'Matrici
    Private Const UID_Mtx_Articolo As String = "38"
    Private Const UID_Mtx_Servizi As String = "39"

    'Colonne matrice articoli/servizi
    Private Const UID_ColRowsHeader As String = "0"
    Private Const UID_ColTipoRiga As String = "257"

    'Campi testata
    Private Const UID_txtCodiceBP As String = "4"

    ''' <summary>
    ''' Only one matrix is treated as active: the item matrix while it is visible, otherwise the
    ''' service matrix (see GetActiveMatrix).
    ''' </summary>
    Private MtxArt As Matrix
    Private MtxSer As Matrix
    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    ''' <summary>
    ''' Line index handed to the edit form: 0 for the fresh document built in add mode, otherwise
    ''' the index resolved from the matrix row.
    ''' </summary>
    Private DocLine As Integer
    ''' <summary>
    ''' Matrix row of the last qualifying right-click; the menu and OK handlers read it later, so it
    ''' must be set before the menu entry can appear.
    ''' </summary>
    Private CurrMatrixRow As Integer

    Private _ObjectType As BoObjectTypes
    ''' <summary>
    ''' Key of the record last loaded into the form; Doc is loaded lazily from it and reset to
    ''' Nothing on each data load.
    ''' </summary>
    Private ObjKey As String
    Private Doc As Documents
#End Region

#Region "Inizializzazione"

    ''' <summary>
    ''' Freezes the form while the matrices are cached and filters set; any failure is logged and
    ''' shown to the user instead of being thrown to the caller.
    ''' </summary>
    Public Sub New(ByVal formUID As String, ByVal objectType As BoObjectTypes)
        Try
            _ObjectType = objectType
            FormUniqueID = formUID
            Form = sboApp.Forms.Item(FormUniqueID)
            Form.Freeze(True)
            SetForm()
            Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." & ex.ToString, 1, "Ok")
        End Try
    End Sub

    ''' <summary>
    ''' Controls are cached before the event filters are set, so no handler can run with MtxArt or
    ''' MtxSer still Nothing.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
    End Sub

    Private Sub SetControls()
        MtxArt = Form.Items.Item(UID_Mtx_Articolo).Specific
        MtxSer = Form.Items.Item(UID_Mtx_Servizi).Specific
    End Sub

    Private Sub SetUDSAndBind()
    End Sub

#End Region

#Region "Gestione eventi della form"

    ''' <summary>
    ''' Releases the event filters once the form has actually unloaded (after-action only).
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' After a successful load, the key is kept and the cached Doc is dropped, so the next edit
    ''' reloads the record now shown instead of reusing the previously browsed one.
    ''' </summary>
    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = FormUniqueID Then
            If Not BusinessObjectInfo.BeforeAction Then
                If BusinessObjectInfo.ActionSuccess Then
                    Select Case BusinessObjectInfo.EventType
                        Case BoEventTypes.et_FORM_DATA_LOAD
                            ObjKey = BusinessObjectInfo.ObjectKey
                            Doc = Nothing
                    End Select
                End If
            End If
        End If
    End Sub

#End Region

#Region "Gestione menu contestuale"

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID = FormUniqueID Then
            Try
                Select Case Form.Mode
                    Case BoFormMode.fm_ADD_MODE, BoFormMode.fm_OK_MODE, BoFormMode.fm_UPDATE_MODE
                        ' The entry is offered only for a before-action click on the row header
                        ' column of either matrix, on a real row; every other event reaching this
                        ' branch removes it.
                        If eventInfo.BeforeAction AndAlso
                            (eventInfo.ItemUID = UID_Mtx_Articolo Or eventInfo.ItemUID = UID_Mtx_Servizi) AndAlso eventInfo.ColUID = UID_ColRowsHeader AndAlso eventInfo.Row > 0 Then
                            CurrMatrixRow = eventInfo.Row
                            ' On the item matrix only rows with an empty type combo qualify; the
                            ' service matrix has no such column, so every row qualifies.
                            If MtxArt.Item.Visible Then
                                'Verifica che la riga sia valorizzata in tipo
                                If DirectCast(MtxArt.Columns.Item(UID_ColTipoRiga).Cells.Item(CurrMatrixRow).Specific, SAPbouiCOM.ComboBox).Selected.Value = "" Then
                                    CreaMenuContestuale()
                                End If
                            Else
                                CreaMenuContestuale()
                            End If
                        Else
                            RimuoviMenuContestuale()
                        End If
                End Select
            Catch ex As Exception
                ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    Private Sub CreaMenuContestuale()
        ' Hangs the entry under menu "1280" at position 1 with the add-on icon.
        AddOn.AggiungiMenu(sboApp.Menus.Item("1280"), mdlCostantiUtente.UID_MY_MENU_AGGIORNA_RIGA_DOCUMENTO, "Aggiorna campi utente", BoMenuType.mt_STRING, 1, UIContext.PathIconaRing)
    End Sub

    Private Sub RimuoviMenuContestuale()
        AddOn.EliminaMenu(mdlCostantiUtente.UID_MY_MENU_AGGIORNA_RIGA_DOCUMENTO)
    End Sub

    ''' <summary>
    ''' Acts only for the selected form and after the click. Update mode is refused because the edit
    ''' would start from the stored record, not the pending changes.
    ''' </summary>
    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        Try
            If Form.Selected Then
                If Not pVal.BeforeAction Then
                    If pVal.MenuUID = mdlCostantiUtente.UID_MY_MENU_AGGIORNA_RIGA_DOCUMENTO Then
                        If Form.Mode = BoFormMode.fm_UPDATE_MODE Then
                            AddOn.StatusBarMsg("Sono presenti delle modifiche non salvate, salvare il documento e ritentare.", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
                        Else
                            AddOn.StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
                            MostraFormAggiornamentoRiga()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString, 1, "Ok")
        End Try
    End Sub

#End Region

#Region "Logica"

    ''' <summary>
    ''' Creates and loads the document only on the first call after a reset; later calls return the
    ''' cached Doc whatever arguments they get.
    ''' </summary>
    Private Function GetDocIstance(ByVal objType As BoObjectTypes, ByVal objKey As String) As Documents
        If Doc Is Nothing Then
            Doc = Company.GetBusinessObject(objType)
            Doc.Browser.GetByKeys(objKey)
        End If
        Return Doc
    End Function

    ''' <summary>
    ''' In add mode there is no stored record, so a new document is built from the header business
    ''' partner code and the current matrix row, with the previous Doc released first. In other
    ''' modes the stored document is loaded and the matrix row is mapped to its line index.
    ''' </summary>
    Private Sub MostraFormAggiornamentoRiga()
        If Form.Mode = BoFormMode.fm_ADD_MODE Then
            Utils.ComUtils.Release(Doc)
            Doc = Company.GetBusinessObject(_ObjectType)
            DocLine = 0
            Doc.CardCode = DirectCast(Form.Items.Item(UID_txtCodiceBP).Specific, EditText).Value
            Doc.DocObjectCode = _ObjectType
            MatrixRowToEntity(CurrMatrixRow)
        Else
            Doc = GetDocIstance(_ObjectType, ObjKey)
            DocLine = Common.Servizi.ServiziDocumento.GetDocLineIndex(Doc, CurrMatrixRow)
        End If

        ' The edit form works on the same Doc instance, so its changes to the line are what
        ' AggiornaInDb or AggiornaInMatrix later read.
        Dim frm As New frmAggiornaRigaDocumento(Doc, DocLine)
        frm.SetOwner(FormUniqueID)
        ' Subscribed on every opening and removed inside the handler, so handlers do not pile up
        ' across openings.
        AddHandler frm.OkPremuto, AddressOf AggiornaRigaOkPremutoHandler
        frm.Show()
    End Sub

    Private Function GetActiveMatrix() As Matrix
        Dim mtx As Matrix
        If MtxArt.Item.Visible Then
            mtx = Me.MtxArt
        Else
            mtx = Me.MtxSer
        End If
        Return mtx
    End Function

    ''' <summary>
    ''' Detaches first, then freezes the form for the update. A saved document is written to the
    ''' database and only then is menu "1304" activated; an unsaved one gets matrix cell changes.
    ''' The unfreeze sits in Finally so errors cannot leave the form frozen.
    ''' </summary>
    Private Sub AggiornaRigaOkPremutoHandler(ByVal aggiornaRateiRiscontiDiTutteLeRighe As Boolean, ByVal sender As frmAggiornaRigaDocumento)
        RemoveHandler sender.OkPremuto, AddressOf AggiornaRigaOkPremutoHandler

        Dim adActive As Boolean = False
        Form.Freeze(True)
        Try
            AddOn.StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
            If Form.Mode = BoFormMode.fm_UPDATE_MODE Or Form.Mode = BoFormMode.fm_OK_MODE Then
                AggiornaInDb(aggiornaRateiRiscontiDiTutteLeRighe)
                adActive = True
            Else
                AggiornaInMatrix(aggiornaRateiRiscontiDiTutteLeRighe)
            End If
            AddOn.StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            If adActive Then
                AddOn.sboApp.ActivateMenuItem("1304")
            End If
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message, 1, "Ok")
        Finally
            Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Relies on Doc and DocLine as prepared by MostraFormAggiornamentoRiga for a stored document.
    ''' </summary>
    Private Sub AggiornaInDb(ByVal aggiornaRateiRiscontiDiTutteLeRighe As Boolean)
        DAL.DocumentoDM.AggiornaCampiUtenteRiga(Doc, DocLine, aggiornaRateiRiscontiDiTutteLeRighe)
    End Sub

    ''' <summary>
    ''' Copies the user fields of the Doc line edited in the form into the active matrix. The type
    ''' column exists only in the item matrix, so cellsTipoRiga stays Nothing for services and the
    ''' OrElse below never touches it. Example with 5 rows and current row 3: with the flag false,
    ''' rows 1 and 2 are skipped, row 3 gets all five fields and the loop exits. With the flag true,
    ''' every untyped row among rows 1 to 5 gets the three accrual fields, only row 3 also gets the
    ''' two leasing fields, and the loop runs to row 5.
    ''' </summary>
    Private Sub AggiornaInMatrix(ByVal aggiornaRateiRiscontiDiTutteLeRighe As Boolean)
        Dim mtx As Matrix = GetActiveMatrix()
        Dim cellsTipoRiga As SAPbouiCOM.Cells = Nothing
        If MtxArt.Item.Visible Then
            cellsTipoRiga = mtx.Columns.Item(UID_ColTipoRiga).Cells
        End If
        Dim cellsRatRisc = mtx.Columns.Item("U_BRABENEX_RateoRisc").Cells
        Dim cellsRatDataIni = mtx.Columns.Item("U_BRABENEX_RatDataIni").Cells
        Dim cellsRatDataFin = mtx.Columns.Item("U_BRABENEX_RatDataFin").Cells
        Dim CellsConLeasing = mtx.Columns.Item("U_BRABENEX_ConLeasing").Cells
        Dim CellsIncLeasing = mtx.Columns.Item("U_BRABENEX_IncLeasing").Cells

        With Doc.Lines.UserFields.Fields
            'Carica i valori dalla riga della form
            Dim RateoRisc = .Item("U_BRABENEX_RateoRisc").Value
            ' Dates are converted to display strings because they are written through
            ' EditText.String, matching how MatrixRowToEntity reads them back.
            Dim RatDataIni = AddOn.DateToString(CDate(.Item("U_BRABENEX_RatDataIni").Value))
            Dim RatDataFin = AddOn.DateToString(CDate(.Item("U_BRABENEX_RatDataFin").Value))
            Dim ConLeasing = CStr(.Item("U_BRABENEX_ConLeasing").Value)
            Dim IncLeasing = .Item("U_BRABENEX_IncLeasing").Value

            'Cicla tutte le righe della matrice
            For i As Integer = 1 To mtx.RowCount
                'Aggiorna la riga solo se richiesto o corrispondente a quella selezionata.
                If aggiornaRateiRiscontiDiTutteLeRighe = True Or i = CurrMatrixRow Then
                    'Verifica che la riga sia valorizzata in tipo
                    If MtxArt.Item.Visible = False OrElse DirectCast(cellsTipoRiga.Item(i).Specific, SAPbouiCOM.ComboBox).Selected.Value = "" Then
                        'Imposta la riga
                        DirectCast(cellsRatRisc.Item(i).Specific, SAPbouiCOM.ComboBox).Select(RateoRisc, BoSearchKey.psk_ByValue)
                        DirectCast(cellsRatDataIni.Item(i).Specific, EditText).String = RatDataIni
                        DirectCast(cellsRatDataFin.Item(i).Specific, EditText).String = RatDataFin
                        ' Leasing fields belong to the selected row only, never to the other rows
                        ' updated in bulk.
                        If i = CurrMatrixRow Then
                            DirectCast(CellsConLeasing.Item(i).Specific, EditText).Value = ConLeasing
                            DirectCast(CellsIncLeasing.Item(i).Specific, SAPbouiCOM.ComboBox).Select(IncLeasing, BoSearchKey.psk_ByValue)
                            If Not aggiornaRateiRiscontiDiTutteLeRighe Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Loads the given matrix row into the new document's line user fields so the edit form opens
    ''' on what the user has entered but not yet saved. Date cells are parsed with
    ''' StringToB1NullDate; combo cells give their selected value.
    ''' </summary>
    Private Sub MatrixRowToEntity(ByVal riga As Integer)
        Dim mtx As Matrix = GetActiveMatrix()
        Dim cellsRatRisc = mtx.Columns.Item("U_BRABENEX_RateoRisc").Cells
        Dim cellsRatDataIni = mtx.Columns.Item("U_BRABENEX_RatDataIni").Cells
        Dim cellsRatDataFin = mtx.Columns.Item("U_BRABENEX_RatDataFin").Cells
        Dim cellsConLeasing = mtx.Columns.Item("U_BRABENEX_ConLeasing").Cells
        Dim cellsIncLeasing = mtx.Columns.Item("U_BRABENEX_IncLeasing").Cells

        Dim udfList = Doc.Lines.UserFields.Fields
        udfList.Item("U_BRABENEX_RateoRisc").Value = DirectCast(cellsRatRisc.Item(riga).Specific, SAPbouiCOM.ComboBox).Selected.Value
        udfList.Item("U_BRABENEX_RatDataIni").Value = AddOn.StringToB1NullDate(DirectCast(cellsRatDataIni.Item(riga).Specific, EditText).String)
        udfList.Item("U_BRABENEX_RatDataFin").Value = AddOn.StringToB1NullDate(DirectCast(cellsRatDataFin.Item(riga).Specific, EditText).String)
        udfList.Item("U_BRABENEX_ConLeasing").Value = DirectCast(cellsConLeasing.Item(riga).Specific, EditText).Value
        udfList.Item("U_BRABENEX_IncLeasing").Value = DirectCast(cellsIncLeasing.Item(riga).Specific, SAPbouiCOM.ComboBox).Selected.Value
    End Sub

#End Region

End Class
