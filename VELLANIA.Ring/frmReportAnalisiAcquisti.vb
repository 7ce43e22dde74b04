' Specialises the archiving report base for a report whose matrix holds document keys in column
' "1" and object types in column "3". On the form background, the context menu gains an
' additional-filters entry. On the matrix row headers it gains entries to view an attachment and
' to release the payment block of a purchase invoice. Both sets appear only when ControllaCreaMenu
' accepts the report's document type. OnRemoveContextMenu deletes these entries after the menu
' closes, and OnAfterMenuEvent dispatches the clicks.
Imports System.IO
Imports SAPbouiCOM
Imports VELLANIA.Ring.Servizi
Imports VELLANIA.Common

Friend NotInheritable Class frmReportAnalisiAcquisti
    Inherits frmReportArchiviazioneBase

#Region " Variabili private "

    ''' <summary>
    ''' Column "0" is the matrix row-header column; right clicks there add the per-row entries.
    ''' </summary>
    Private Const UID_ColRowsHeader As String = "0"
#End Region

#Region "Costruttore"
    Public Sub New(ByVal formUID As String)
        MyBase.New(formUID)
    End Sub
#End Region

#Region "Proprieta"

    Protected Overrides ReadOnly Property UID_ColDocEntry() As String
        Get
            Return "1"
        End Get
    End Property

    Protected Overrides ReadOnly Property UID_ColObjType() As String
        Get
            Return "3"
        End Get
    End Property

    Protected Overrides ReadOnly Property UID_Matrix() As String
        Get
            ' Item UIDs and column UIDs are looked up separately, so sharing "3" with
            ' UID_ColObjType does not clash.
            Return "3"
        End Get
    End Property

#End Region

#Region "Gestione Eventi"

    Protected Overrides Sub OnCreateContextMenu(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo)
        If ControllaCreaMenu() Then
            If eventInfo.ItemUID = "" Then
                CreaMenuArchiviazione()
                With AddOn.sboApp.Menus.Item("1280")
                    Dim MenuItemFiltriAggiuntivi As SAPbouiCOM.MenuItem = .SubMenus.Add(UID_MY_MENU_FILTRIAGGIUNTIVI, "Filtri aggiuntivi", BoMenuType.mt_STRING, 2)
                    ' The embedded bitmap is written to the temp folder because the menu image is
                    ' set from a file path; an error setting it is ignored, so the entry still
                    ' appears.
                    Dim pathImg As String = Path.GetTempPath & "FiltriAggiuntivi.bmp"
                    My.Resources.Resources.FiltriAggiuntivi.Save(pathImg)
                    Try
                        MenuItemFiltriAggiuntivi.Image = pathImg
                    Catch ex As Exception
                    End Try
                End With
            End If
            If eventInfo.ItemUID = UID_Matrix And eventInfo.ColUID = UID_ColRowsHeader Then
                With AddOn.sboApp.Menus.Item("1280")
                    With .SubMenus
                        .Add(UID_MY_MENU_ARCHVISDOC1, "Visualizza allegato", BoMenuType.mt_STRING, 1)
                        .Add(UID_MY_MENU_SBLOCCA_PAGAMENTO, "Sblocca pagamento", BoMenuType.mt_STRING, 2)
                    End With
                End With
            End If
        End If
    End Sub
    Protected Overrides Sub OnRemoveContextMenu()
        ' The base entries are removed first, then the three entries this class adds, each only if
        ' it is present.
        MyBase.OnRemoveContextMenu()
        If AddOn.sboApp.Menus.Exists(UID_MY_MENU_FILTRIAGGIUNTIVI) Then
            AddOn.sboApp.Menus.RemoveEx(UID_MY_MENU_FILTRIAGGIUNTIVI)
        End If
        If AddOn.sboApp.Menus.Exists(UID_MY_MENU_SBLOCCA_PAGAMENTO) Then
            AddOn.sboApp.Menus.RemoveEx(UID_MY_MENU_SBLOCCA_PAGAMENTO)
        End If
        If AddOn.sboApp.Menus.Exists(UID_MY_MENU_ARCHVISDOC1) Then
            AddOn.sboApp.Menus.RemoveEx(UID_MY_MENU_ARCHVISDOC1)
        End If
    End Sub

    Protected Overrides Sub OnAfterMenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent)

        Try
            Select Case pVal.MenuUID
                Case UID_MY_MENU_FILTRIAGGIUNTIVI
                    StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    ' The filters form receives GetDocs(False), while the row entries below use
                    ' GetDocs(True) and need at least one document.
                    Dim frmFiltriAgg As New frmFiltriAggiuntivi(FormUniqueID, GetDocs(False))
                    frmFiltriAgg.Show()
                Case UID_MY_MENU_ARCHVISDOC1, UID_MY_MENU_SBLOCCA_PAGAMENTO
                    Dim docs As IList(Of BO.Documento) = GetDocs(True)
                    If docs.Count = 0 Then
                        StatusBarMsg("Nessun documento selezionato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                    Else
                        Select Case pVal.MenuUID
                            Case UID_MY_MENU_ARCHVISDOC1
                                ' Only docs(0) is acted on, even when more documents are returned.
                                ServiziArchiviazione.VisualizzaAllegati(docs(0).ObjectType, docs(0).DocEntry)
                            Case UID_MY_MENU_SBLOCCA_PAGAMENTO
                                ' ObjectType is held as a string, so it is converted before being
                                ' compared with the purchase invoice enum value.
                                If CInt(docs(0).ObjectType) = SAPbobsCOM.BoObjectTypes.oPurchaseInvoices Then
                                    SbloccaPagamentoFatturaAcquisto(docs(0).DocEntry)
                                Else
                                    StatusBarMsg("Tipo documento non supportato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                                End If
                        End Select
                    End If
            End Select
        Catch ex As Exception
            StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Concrete"

    ''' <summary>
    ''' Loads the invoice by DocEntry, clears PaymentBlock only when it is set, and saves it. An
    ''' Update failure throws with the company's last error code and text, and OnAfterMenuEvent
    ''' catches, logs and shows that error.
    ''' </summary>
    Private Sub SbloccaPagamentoFatturaAcquisto(docEntry As Integer)
        Dim doc As SAPbobsCOM.Documents = mdlMain.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
        If doc.GetByKey(docEntry) Then
            If doc.PaymentBlock = SAPbobsCOM.BoYesNoEnum.tNO Then
                StatusBarMsg("Il pagamento risulta già sbloccato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Else
                doc.PaymentBlock = SAPbobsCOM.BoYesNoEnum.tNO
                If doc.Update() <> 0 Then
                    Throw New ApplicationException("Errore durante il salvataggio del documento: " & mdlMain.Company.GetLastErrorCode & " " & mdlMain.Company.GetLastErrorDescription)
                Else
                    StatusBarMsg("Operazione completata.", BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If
            End If
        Else
            StatusBarMsg("Fattura fornitore non trovata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
        End If
    End Sub

    ''' <summary>
    ''' Scans rows 1 to RowCount and takes the object type from the first row whose type cell is
    ''' non-empty. Example: types "", "" and then a purchase return give False. A matrix with no
    ''' non-empty cell also gives False. Any type other than a purchase order, delivery or return
    ''' gives True, which lets the menus be built.
    ''' </summary>
    Private Function ControllaCreaMenu() As Boolean
        Dim ObjTypeString As String
        Dim ObjType As String = ""
        For i As Integer = 1 To Mtx.RowCount
            ObjTypeString = DirectCast(Mtx.Columns.Item(UID_ColObjType).Cells.Item(i).Specific, SAPbouiCOM.EditText).Value
            If ObjTypeString.Length > 0 Then
                ObjType = ObjTypeString
                Exit For
            End If
        Next

        If ObjType.Length = 0 Then
            Return False
        Else
            Select Case ObjType
                Case SAPbobsCOM.BoObjectTypes.oPurchaseOrders, SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes, SAPbobsCOM.BoObjectTypes.oPurchaseReturns
                    Return False
                Case Else
                    Return True
            End Select
        End If

    End Function

#End Region
End Class
