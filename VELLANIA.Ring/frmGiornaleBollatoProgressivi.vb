' Shows the ledger's page and row progressive records in a grid, lets the user change the final
' page and final row of some records or delete them, and saves the changes when OK is pressed. The
' constructor builds the form from an XML resource, sets up the grid, event filters and handlers,
' and fills the grid through SetData. Changes are tracked per row by the Modificato column, which
' the validate event sets to 1, and deleted IDs are collected in ListaEliminati. Salva writes both
' to the database only after ControllaDati accepts the data, and then the grid is reloaded.
' IsModificabile decides which rows may be edited or deleted.
Option Explicit On
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi

Partial Public Class frmGiornaleBollatoProgressivi

  'UNIQUE ID FORM
  Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_GIORNALE_BOLLATO_PROGRESSIVI

  'UNIQUE ID CONTROLLI
  Private Const UID_ColIdProgressivo As String = "Code"
  ''' <summary>
  ''' These names are the column UIDs passed to DataTable.GetValue and SetValue, so they must match
  ''' the columns of the grid's DataTable.
  ''' </summary>
  Private Const UID_ColAnno As String = "Anno"
  Private Const UID_ColPeriodo As String = "Periodo"
  Private Const UID_ColPagInizio As String = "PagInizio"
  Private Const UID_ColPagFine As String = "PagFine"
  Private Const UID_ColRigaInizio As String = "RigaInizio"
  Private Const UID_ColRigaFine As String = "RigaFine"
  Private Const UID_ColSaldoDare As String = "SaldoDare"
  Private Const UID_ColSaldoAvere As String = "SaldoAvere"
  ''' <summary>
  ''' Modificato is a 0/1 flag. SetData sets it to 0, the validate event sets it to 1, and only rows
  ''' with 1 are checked and saved.
  ''' </summary>
  Private Const UID_ColModificato As String = "Modificato"
  ''' <summary>
  ''' This is the ColUID reported when the row header is right-clicked, and it is the only place
  ''' where the delete menu is enabled.
  ''' </summary>
  Private Const UID_ColRowsHeader As String = "RowsHeader"
  Private UID_grdProgressivi As String = "grdProgres"
  ''' <summary>
  ''' "1" is the standard UID of the OK button in SAP Business One forms.
  ''' </summary>
  Private UID_cmdOk As String = "1"

  'CONTROLLI NELLA FORM
  Private grdProgressivi As SAPbouiCOM.Grid

  ' OGGETTI DI CLASSE
  Private Form As SAPbouiCOM.Form
  ''' <summary>
  ''' Each event handler compares this to the event's FormUID so that it ignores events from other
  ''' forms.
  ''' </summary>
  Private FormUniqueID As String

  'LISTA PROGRESSIVI DA ELIMINAZIONE
  Private ListaEliminati As New List(Of String)

  'APRE LA FORM
  Public Sub New()
    Try
      CreateForm()
      ' Freezing prevents redraws while the controls are set up and the data is loaded.
      Form.Freeze(True)
      FormUniqueID = Form.UniqueID
      SetForm()
      Form.Freeze(False)

      AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

    Catch ex As Exception
      ServiziLog.LogException(ex)
      ' An exception whose COM ErrorCode is -10 is only logged. Any other exception is also shown
      ' in a message box.
      If Not ((TypeOf ex Is System.Runtime.InteropServices.COMException) AndAlso
              (CType(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10)) Then
        sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString), 1, "Ok")
      End If
    End Try
  End Sub

  Private Sub CreateForm()
    Dim FormCreationPars As SAPbouiCOM.FormCreationParams = DirectCast(sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)
    FormCreationPars.FormType = FORM_TYPE
    FormCreationPars.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.GiornaleBollatoProgressivi)
    FormCreationPars.UniqueID = AddOn.GenerateFormUID()
    Form = sboApp.Forms.AddEx(FormCreationPars)
  End Sub

  Public Sub Show()
    If Form IsNot Nothing Then
      UI.UiUtils.CentraForm(Form)
      Form.Visible = True
    End If
  End Sub

  ''' <summary>
  ''' SetControls must run first, because SetData and the handlers use grdProgressivi.
  ''' </summary>
  Private Sub SetForm()
    SetControls()
    SetUDSAndBind()
    SetEventFilters()
    AddHandlers()
    LoadCombo()
    SetData()

    ' Standard menu IDs: duplicate record and find record are disabled because they do not apply
    ' to this grid.
    Form.EnableMenu("1282", False)  ' DUPLICA RECORD
    Form.EnableMenu("1281", False)  ' TROVA RECORD
    Form.Settings.Enabled = False
  End Sub

  Private Sub SetControls()
    grdProgressivi = CType(Form.Items.Item(UID_grdProgressivi).Specific, SAPbouiCOM.Grid)
  End Sub

  Private Sub SetUDSAndBind()

  End Sub

  Private Sub SetEventFilters()
    ' Registers all event types for this form type. The filters are removed on FORM_UNLOAD.
    AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
  End Sub

  Private Sub RemoveFilters()
    AddOn.RemoveEventFilters(FORM_TYPE)
  End Sub

  Private Sub LoadCombo()

  End Sub

  ''' <summary>
  ''' Row i of the DataTable holds progressivi(i) in the order GetAll returns them. IsModificabile
  ''' relies on this order, because it looks at the following row.
  ''' </summary>
  Private Sub SetData()
    Try
      Dim progressivi As IList(Of GiornaleBollatoProgressivo) = GiornaleBollatoProgressivoDM.GetAll
      Dim dt As SAPbouiCOM.DataTable = grdProgressivi.DataTable
      dt.Rows.Clear()
      ' Adds count empty rows in one call and then fills them. With zero records the grid stays
      ' empty.
      dt.Rows.Add(progressivi.Count)

      Dim i As Integer
      For i = 0 To progressivi.Count - 1
        dt.SetValue(UID_ColIdProgressivo, i, progressivi(i).Id)
        dt.SetValue(UID_ColPeriodo, i, progressivi(i).Periodo)
        dt.SetValue(UID_ColAnno, i, progressivi(i).Anno)
        dt.SetValue(UID_ColPagInizio, i, progressivi(i).PaginaIniziale)
        dt.SetValue(UID_ColPagFine, i, progressivi(i).PaginaFinale)
        dt.SetValue(UID_ColRigaInizio, i, progressivi(i).RigaIniziale)
        dt.SetValue(UID_ColRigaFine, i, progressivi(i).RigaFinale)
        dt.SetValue(UID_ColSaldoDare, i, CDbl(progressivi(i).SaldoDare))
        dt.SetValue(UID_ColSaldoAvere, i, CDbl(progressivi(i).SaldoAvere))
        ' A reload clears every change flag, so edits saved before the reload are not saved again.
        dt.SetValue(UID_ColModificato, i, 0)
      Next
      dt = Nothing
    Catch ex As Exception
      ServiziLog.LogException(ex)
      sboApp.MessageBox(ex.ToString, 1, "Ok")
    End Try
  End Sub

  Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
    If eventInfo.FormUID <> FormUniqueID Then Exit Sub

    Try
      ' Runs before the menu opens, so that delete is enabled only for a right-click on a row
      ' header and disabled elsewhere.
      If eventInfo.BeforeAction Then
        If eventInfo.ItemUID = UID_grdProgressivi AndAlso _
           eventInfo.Row <> -1 AndAlso _
           eventInfo.ColUID = UID_ColRowsHeader Then
          CreaMenuContestuale()
        Else
          RimuoviMenuContestuale()
        End If
      End If

    Catch ex As Exception
      ServiziLog.LogException(ex)
      sboApp.MessageBox(ex.ToString, 1, "Ok")
    End Try
  End Sub

  Private Sub CreaMenuContestuale()
    Form.EnableMenu("1283", True)             ' Elimina record
  End Sub

  Private Sub RimuoviMenuContestuale()
    Form.EnableMenu("1283", False)           ' Elimina record
  End Sub

  Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
    ' MenuEvent has no form UID, so Form.Selected limits handling to when this form is active. The
    ' handler acts only after the menu action.
    If Not Form.Selected OrElse pVal.BeforeAction Then
      Exit Sub
    End If

    Select Case pVal.MenuUID
      Case "1283" ' Elimina record
        ' Takes the first selected row in row order.
        Dim rigaSelezionata As Integer = grdProgressivi.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_RowOrder)
        If IsModificabile(rigaSelezionata) Then
          ' The delete is only queued here. Switching to UPDATE mode lets OK save it.
          ListaEliminati.Add(grdProgressivi.DataTable.GetValue(UID_ColIdProgressivo, rigaSelezionata).ToString)
          grdProgressivi.DataTable.Rows.Remove(rigaSelezionata)
          Form.Mode = SAPbouiCOM.BoFormMode.fm_UPDATE_MODE
        Else
          AddOn.StatusBarMsg("Eliminazione impossibile: esistono progressivi successivi.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        End If
    End Select
  End Sub

  Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
    If pVal.FormUID <> FormUniqueID Then Exit Sub

    If pVal.BeforeAction Then
      Select Case pVal.EventType
        Case SAPbouiCOM.BoEventTypes.et_KEY_DOWN
          Select Case pVal.ItemUID
            Case UID_grdProgressivi
              Select Case pVal.ColUID
                Case UID_ColPagFine, UID_ColRigaFine
                  ' The keystroke is cancelled on the final page and final row columns of a locked
                  ' row. Row -1 is skipped.
                  If pVal.Row <> -1 AndAlso Not IsModificabile(pVal.Row) Then
                    BubbleEvent = False
                    AddOn.StatusBarMsg("Non è possibile modificare il progressivo.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                  End If
              End Select
          End Select
      End Select

    Else
      Select Case pVal.EventType
        Case SAPbouiCOM.BoEventTypes.et_VALIDATE
          ' After a change is validated, the row is flagged for saving only if it is modifiable.
          If pVal.ItemUID = UID_grdProgressivi And pVal.ItemChanged Then
            If IsModificabile(pVal.Row) Then
              grdProgressivi.DataTable.SetValue(UID_ColModificato, pVal.Row, 1)
            End If
          End If

        Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
          Select Case pVal.ItemUID
            Case UID_cmdOk
              Manage_cmdOK_Click()
          End Select

        Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
          grdProgressivi.AutoResizeColumns()

        ' Unloading removes the filters and handlers, so a closed form no longer receives events.
        Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
          Me.RemoveFilters()
          Me.RemoveHandlers()
      End Select
    End If
  End Sub

  Private Sub Manage_cmdOK_Click()
    ' On invalid data the form stays in UPDATE mode, so the pending changes can be corrected and
    ' saved again.
    If Not ControllaDati() Then
      Form.Mode = SAPbouiCOM.BoFormMode.fm_UPDATE_MODE
      Exit Sub
    End If

    Try
      Form.Freeze(True)
      AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
      Salva()
      ' Reloading after saving shows the database state and resets the Modificato flags.
      SetData()
      AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
    Catch ex As Exception
      AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
      ServiziLog.LogException(ex)
      sboApp.MessageBox(ex.Message, 1, "Ok")
    Finally
      Form.Freeze(False)
    End Try
  End Sub

  ''' <summary>
  ''' Checks only flagged rows and stops at the first error. For example, PagInizio 5 with PagFine 3
  ''' fails with the page message, and nothing is saved.
  ''' </summary>
  Private Function ControllaDati() As Boolean
    With grdProgressivi.DataTable
      Dim i As Integer
      Dim paginaIniziale, paginaFinale As Integer
      For i = 0 To .Rows.Count - 1
        If CInt(.GetValue(UID_ColModificato, i)) = 1 Then
          paginaIniziale = CInt(.GetValue(UID_ColPagInizio, i))
          paginaFinale = CInt(.GetValue(UID_ColPagFine, i))
          If paginaIniziale > paginaFinale Then
            AddOn.StatusBarMsg("L'ultima pagina non può essere minore della prima.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Return False
          End If

          ' The same rule applies to rows: RigaInizio must not be greater than RigaFine.
          If CInt(.GetValue(UID_ColRigaInizio, i)) > CInt(.GetValue(UID_ColRigaFine, i)) Then
            AddOn.StatusBarMsg("L'ultima riga non può essere minore della prima.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Return False
          End If
        End If
      Next
    End With
    Return True
  End Function

  Private Sub Salva()
    With grdProgressivi.DataTable
      Dim i As Integer
      Dim pagina As Integer
      Dim riga As Integer
      Dim idProgressivo As String
      For i = 0 To .Rows.Count - 1
        If CInt(.GetValue(UID_ColModificato, i)) = 1 Then
          idProgressivo = .GetValue(UID_ColIdProgressivo, i).ToString
          ' Only the final page and the final row are written. The start values and balances shown
          ' in the grid are not saved.
          pagina = CInt(.GetValue(UID_ColPagFine, i))
          riga = CInt(.GetValue(UID_ColRigaFine, i))

          GiornaleBollatoProgressivoDM.AggiornaPaginaRigaFinale(idProgressivo, pagina, riga)
        End If
      Next
    End With

    ' Deletions run after the updates, using the IDs queued by the delete menu.
    For Each itemElim As String In ListaEliminati
      GiornaleBollatoProgressivoDM.Elimina(itemElim)
    Next
    ' Emptying the list keeps a later save from deleting the same IDs again.
    ListaEliminati.Clear()
  End Sub

  Public Sub Close()
    Form.Close()
  End Sub

  ''' <summary>
  ''' A row may change if it is the last row, or if the next row starts at row 1, which means it is
  ''' the first of its period. Example with 3 rows: row 2 gives Rows.Count 3 = 2 + 1, so True. Row 0
  ''' with row 1 having RigaInizio 4 gives False.
  ''' </summary>
  Private Function IsModificabile(ByVal riga As Integer) As Boolean
    If grdProgressivi.Rows.Count = riga + 1 Then 'Ultimo progressivo nella griglia
      Return True
    ElseIf CInt(grdProgressivi.DataTable.GetValue(UID_ColRigaInizio, riga + 1)) = 1 Then ' Esiste il successivo, ma è il primo progressivo nel suo periodo
      Return True
    Else
      Return False
    End If
  End Function
End Class
