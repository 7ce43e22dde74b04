' Adds a context menu entry to a series list form that opens frmBlocchiIvaPerSerie for one series.
' A right-click on the row header column of the matrix adds the entry under menu "1280", and any
' other right-click on the form removes it. Choosing the entry reads the series id and name from
' the selected row and passes them to the new form. SetClass resolves the matrix and calls
' AddHandlers, and the unload branch of the item event calls RemoveHandlers.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.BO

''' <summary>
''' CatchSeriesBloccoCodiciIva
''' </summary>
<CLSCompliant(False)>
Partial Public Class CatchSeriesBloccoCodiciIva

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
      ' Unfreezing here keeps a failed setup from leaving the form frozen.
      If Form IsNot Nothing Then Form.Freeze(False)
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
        ' Row > 0 limits the entry to data rows. Handling the before-action event adds the entry
        ' before the menu is displayed.
        If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_Mtx AndAlso eventInfo.Row > 0 AndAlso eventInfo.ColUID = UID_ColRowsHeader Then
          CreaMenuContestuale()
        Else
          RimuoviMenuContestuale()
        End If
      Catch ex As Exception
        ServiziLog.LogException(ex)
        sboApp.MessageBox(ex.ToString())
      End Try
    End If
  End Sub

  Private Sub CreaMenuContestuale()
    ' The entry is inserted at position 1 of the existing submenu list.
    sboApp.Menus.Item("1280").SubMenus.Add(UID_MY_MENU_BLOCCOIVAPERSERIE, "Blocco codici iva", SAPbouiCOM.BoMenuType.mt_STRING, 1)
  End Sub

  Private Sub RimuoviMenuContestuale()
    ' The entry is removed only when present, because most right-clicks reach here without it
    ' having been added.
    If (sboApp.Menus.Exists(UID_MY_MENU_BLOCCOIVAPERSERIE)) Then
      sboApp.Menus.RemoveEx(UID_MY_MENU_BLOCCOIVAPERSERIE)
    End If
  End Sub

  Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
    If Form.Selected Then
      If Not pVal.BeforeAction Then
        If pVal.MenuUID = UID_MY_MENU_BLOCCOIVAPERSERIE Then
          Dim idRigaSelezionata As Integer = -1
          ' Rows are 1-based. The lowest-numbered selected row is used, which is not necessarily
          ' the row that was right-clicked, and nothing happens when no row is selected.
          For i As Integer = 1 To Mtx.RowCount
            If Mtx.IsRowSelected(i) Then
              idRigaSelezionata = i
              Exit For
            End If
          Next

          If idRigaSelezionata > -1 Then
            ' The series column must hold an integer, because a non-numeric value makes CType
            ' throw here.
            Dim idSerie As Integer = CType(DirectCast(Mtx.Columns.Item(UID_ColSerie).Cells.Item(idRigaSelezionata).Specific, SAPbouiCOM.EditText).Value, Integer)
            Dim nomeSerie As String = DirectCast(Mtx.Columns.Item(UID_ColNomeSerie).Cells.Item(idRigaSelezionata).Specific, SAPbouiCOM.EditText).Value
            ShowFormBloccoCodiciIVA(idSerie, nomeSerie)

          End If
        End If
      End If
    End If
  End Sub

  Private Sub ShowFormBloccoCodiciIVA(ByVal idSerie As Integer, ByVal nomeSerie As String)

    Try
      Dim oFrm As New frmBlocchiIvaPerSerie(idSerie, nomeSerie)
      oFrm.Show()
    Catch ex As Exception
      ServiziLog.LogException(ex)
      sboApp.MessageBox(ex.ToString())
    End Try

  End Sub

#End Region

End Class
