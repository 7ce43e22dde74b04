' Lets the current user record an unblock of one document series from a series list form. A
' right-click on the matrix row header reads that row's series group and adds a context menu entry
' only if the group equals RingParams.Controlli.GruppoSeriePrimaNota; other right-clicks on the
' form remove the entry. Choosing the entry takes the first selected row, checks that the series
' is used by purchase invoices or credit notes, and asks for confirmation. It then stores a
' SblocchiPerUtente record linking the user to the series. SetClass adds the handlers, and unload
' removes them.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.BO

''' <summary>
''' CatchSeriesSblocchiPerUtente
''' </summary>
<CLSCompliant(False)>
Partial Public Class CatchSeriesSblocchiPerUtente

#Region "Variabili di Form"
  'Form
  Private Form As SAPbouiCOM.Form
  Private FormUniqueID As String

  'Matrix
  Const UID_Mtx As String = "4"
  Const UID_ColRowsHeader As String = "0"
  Const UID_ColSerie As String = "10"

  Const UID_ColNomeSerie As String = "1"

#End Region

  Public Sub New(ByVal formUID As String)

    Try
      FormUniqueID = formUID
      Form = sboApp.Forms.Item(FormUniqueID)
      Form.Freeze(True)
      SetClass()
      Form.Freeze(False)
    Catch ex As Exception
      ServiziLog.LogException(ex)
      sboApp.MessageBox("Errore durante il caricamento." & ex.ToString())
    End Try

  End Sub

#Region "SetClass"

  Private Sub SetClass()

    SetControls()
    SetUDSAndBind()
    SetEventFilters()
    AddHandlers()

  End Sub

#End Region

#Region "SetControls"

  Dim Mtx As SAPbouiCOM.Matrix

  Private Sub SetControls()

    Mtx = Form.Items.Item(UID_Mtx).Specific

  End Sub

#End Region

#Region "Set UserDataSources"

  Private Sub SetUDSAndBind()

  End Sub

#End Region

#Region "EventFilters"

  Private Sub SetEventFilters()

  End Sub

#End Region

#Region "RemoveEventFilters"

  Private Sub RemoveFilters()

  End Sub

#End Region

#Region "Events"
  Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
    If pVal.FormUID = FormUniqueID Then
      If Not pVal.BeforeAction Then
        Select Case pVal.EventType
          Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
            RemoveFilters()
            RemoveHandlers()
        End Select
      End If
    End If
  End Sub

  Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

  End Sub

  Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)

    If eventInfo.FormUID = FormUniqueID Then
      Try
        ' Passes the clicked row so the menu condition is checked against that row's series group.
        If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_Mtx AndAlso eventInfo.Row > 0 AndAlso eventInfo.ColUID = UID_ColRowsHeader Then
          CreaMenuContestuale(eventInfo.Row)

        Else
          RimuoviMenuContestuale()
        End If
      Catch ex As Exception
        ServiziLog.LogException(ex)
        sboApp.MessageBox(ex.ToString())
      End Try
    End If
  End Sub

  Private Sub CreaMenuContestuale(ByVal riga As Integer)

    ' Reads the series group from the combo box at column index 10 of the clicked row. When the
    ' combo has no selected value, no menu entry is added.
    Dim valueGruppoSerie As SAPbouiCOM.ValidValue = DirectCast(Mtx.Columns.Item(10).Cells.Item(riga).Specific, SAPbouiCOM.ComboBox).Selected
    Dim gruppoSerie As Int16
    If valueGruppoSerie IsNot Nothing Then
      ' CType throws if the value is not a number in Int16 range, and the caller's Try then logs
      ' it and shows it.
      gruppoSerie = CType(valueGruppoSerie.Value, Int16)

      If CanShowContextMenu(gruppoSerie) Then
        AddOn.AggiungiMenu(sboApp.Menus.Item("1280"), UID_MY_MENU_SBLOCCA_SERIE_PRIMA_NOTA, "Sblocca temporaneamente la serie per l'inserimento della prima nota", SAPbouiCOM.BoMenuType.mt_STRING, -1, UIContext.PathIconaRing)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Returns True only on an exact match. For example, with a configured group of 3, a row in group
  ''' 3 shows the entry and a row in group 2 does not.
  ''' </summary>
  Private Function CanShowContextMenu(ByVal gruppoSerie As Int16) As Boolean
    If RingParams.Controlli.GruppoSeriePrimaNota <> gruppoSerie Then Return False

    Return True
  End Function

  Private Sub RimuoviMenuContestuale()
    ' Called on every other right-click of this form, whether or not the entry was added.
    AddOn.EliminaMenu(UID_MY_MENU_SBLOCCA_SERIE_PRIMA_NOTA)
  End Sub

  Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
    If Form.Selected Then
      If Not pVal.BeforeAction Then
        If pVal.MenuUID = UID_MY_MENU_SBLOCCA_SERIE_PRIMA_NOTA Then
          Dim idRigaSelezionata As Integer = -1
          ' Uses the lowest-numbered selected row, which can differ from the row whose group was
          ' checked when the menu was built.
          For i As Integer = 1 To Mtx.RowCount
            If Mtx.IsRowSelected(i) Then
              idRigaSelezionata = i
              Exit For
            End If
          Next

          If idRigaSelezionata > -1 Then
            Dim idSerie As Integer = CType(DirectCast(Mtx.Columns.Item(UID_ColSerie).Cells.Item(idRigaSelezionata).Specific, SAPbouiCOM.EditText).Value, Integer)
            Dim nomeSerie As String = DirectCast(Mtx.Columns.Item(UID_ColNomeSerie).Cells.Item(idRigaSelezionata).Specific, SAPbouiCOM.EditText).Value
            SbloccaSerie(idSerie, nomeSerie)

          End If
        End If
      End If
    End If
  End Sub

  Private Sub SbloccaSerie(ByVal idSerie As Integer, ByVal nomeSerie As String)
    If ControllaDati(idSerie) Then
      ' No is the default button, and only a return of 1, the Si button, proceeds.
      If sboApp.MessageBox("Si conferma lo sblocco temporaneo della serie '" & nomeSerie & "' ?", 2, "Si", "No") = 1 Then
        Try
          AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
          Sblocca(idSerie)
          AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
        Catch ex As Exception
          AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
          ServiziLog.LogException(ex)
          sboApp.MessageBox(ex.Message)
        End Try
      Else
        AddOn.StatusBarMsg("Operazione annullata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Accepts the series when the object types it serves include purchase invoices or purchase
  ''' credit notes, even alongside other types. Otherwise it reports an error and returns False.
  ''' </summary>
  Private Function ControllaDati(ByVal idSerie As Integer) As Boolean
    Dim lista As IList(Of SAPbobsCOM.BoObjectTypes) = ServiziSeries.GetDocumentsBySeries(idSerie)
    If Not (lista.Contains(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices) Or lista.Contains(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes)) Then
      AddOn.StatusBarMsg("È possibile sbloccare solo serie appartenenti a fatture/note di credito d'acquisto.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
      Return False
    End If

    Return True
  End Function

  Private Sub Sblocca(ByVal idSerie As Integer)
    Dim sblocco As New SblocchiPerUtente
    ' UserSignature is the internal id of the logged-in user, so the record is tied to whoever
    ' confirmed.
    sblocco.IdUtente = Company.UserSignature
    sblocco.IdSerieSbloccoPrimaNota = idSerie
    ServiziSblocchiPerUtente.Crea(sblocco)
  End Sub

#End Region

End Class
