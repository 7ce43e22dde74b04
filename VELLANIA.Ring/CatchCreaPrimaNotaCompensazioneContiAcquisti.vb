' Listens to data events of one form and, once a purchase invoice has been added successfully,
' creates compensation journal entries for it through ServiziCompensazioneContiAcquisti. The
' constructor binds the instance to the form UID and runs SetForm, which ends with SetHandlers,
' and the unload branch of the item event calls RemoveHandlers. The data event reads the document
' entry from the object key and passes it to CreaPrimeNota, which shows progress and errors in the
' status bar.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

<CLSCompliant(False)>
Partial Public Class CatchCreaPrimaNotaCompensazioneContiAcquisti

  Private Form As SAPbouiCOM.Form
  Private FormUniqueID As String
  Private ObjType As String
  Private ObjKey As String

  Public Sub New(ByVal formUID As String)
    Try

      FormUniqueID = formUID
      Form = sboApp.Forms.Item(FormUniqueID)
      Form.Freeze(True)
      SetForm()
      Form.Freeze(False)
    Catch ex As Exception
      ServiziLog.LogException(ex)
      sboApp.MessageBox("Errore durante il caricamento." & ex.ToString())
    End Try
  End Sub

  Private Sub SetForm()
    SetControls()
    SetUDSAndBind()
    SetHandlers()
  End Sub

  Private Sub SetControls()
  End Sub

  Private Sub SetUDSAndBind()
  End Sub

  Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

    ' Only after-action events of the bound form are handled, and unload is where the handlers are
    ' removed.
    If pVal.FormUID = FormUniqueID Then
      If Not pVal.BeforeAction Then
        Select Case pVal.EventType
          Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
            RemoveHandlers()
        End Select
      End If
    End If

  End Sub

  Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

    If BusinessObjectInfo.FormUID = FormUniqueID Then
      ' Runs only after a successful add of an invoice ("18"). A failed save, an update or a draft creates no entries.
      If BusinessObjectInfo.BeforeAction = False AndAlso
         BusinessObjectInfo.ActionSuccess Then
        Select Case BusinessObjectInfo.EventType

          Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD
            'crea prima nota (controlli saranno fatti prima del salvataggio del doc
            ' nel momento in cui si cercherà di selezionare il conto in apertura pagamento
            ' lato B1UP)

            ObjType = BusinessObjectInfo.Type
            ' ObjectKey is an XML string rather than a number, so GetDocumentEntryFromXml extracts
            ' the integer document entry from it.
            ObjKey = BusinessObjectInfo.ObjectKey

            If ObjType = ObjectType.oPurchaseInvoices Then CreaPrimeNota(VELLANIA.Common.Servizi.ServiziXml.GetDocumentEntryFromXml(ObjKey))
        End Select
      End If
    End If
  End Sub

  ''' <summary>
  ''' The invoice is already saved when this runs, so every failure is caught and reported without
  ''' touching the document. Validation errors go only to the status bar. Any other exception is
  ''' also logged and shown in a message box.
  ''' </summary>
  Private Sub CreaPrimeNota(ByVal docEntryFatturaAcquisto As Integer)
    Try
      AddOn.StatusBarMsg("Ring: creazione prime nota compensazione...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
      ServiziCompensazioneContiAcquisti.CreaPrimeNotaCompensazione(docEntryFatturaAcquisto)

      ' Clears the long-lived progress message once creation succeeds.
      AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
    Catch ex As ValidationException
      AddOn.StatusBarMsg(ex.Message, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
    Catch ex As Exception
      ServiziLog.LogException(ex)
      AddOn.StatusBarMsg("Errore durante la creazione delle prime nota di compensazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
      sboApp.MessageBox("Errore durante la creazione delle prime nota di compensazione: " & ex.ToString)

    End Try
  End Sub

End Class
