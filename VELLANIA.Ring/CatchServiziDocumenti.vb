Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports PRINOFEN.Common.AppFX.Utils

''' <summary>
''' The services of the settings page Servizi on the A/P invoice (form 141): with "read the payment block from the
''' business partner" on (Parametri.Servizi.LeggiBloccoPagamentoDaBpInFattureAcquisto), an invoice just added takes its
''' supplier's payment block and its reason.
''' </summary>
Public Class CatchServiziDocumenti

    ''' <summary>
    ''' The UID of the one form this instance serves. Both handlers compare each incoming event
    ''' against it, since the client raises these events for every open form.
    ''' </summary>
    Private ReadOnly FormUniqueID As String

    Public Sub New(ByVal formUID As String)
        FormUniqueID = formUID
        ' Both handlers stay attached, keeping this instance alive through the delegates, until
        ' this form's unload event detaches them.
        AddHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        AddHandler AddOn.sboApp.FormDataEvent, AddressOf SBO_Application_FormDataEvent
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Only this form's after-action unload is acted on, and it detaches both handlers. No
        ' other item event does anything here.
        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction AndAlso pVal.EventType = BoEventTypes.et_FORM_UNLOAD Then
            RemoveHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
            RemoveHandler AddOn.sboApp.FormDataEvent, AddressOf SBO_Application_FormDataEvent
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        ' The code runs only after an add has succeeded (after action, with ActionSuccess), for a
        ' purchase invoice, and only while the setting is on. ObjectKey carries the new document's
        ' key, from which GetDocumentEntryFromXml reads the DocEntry.
        If BusinessObjectInfo.FormUID = FormUniqueID AndAlso Not BusinessObjectInfo.BeforeAction AndAlso BusinessObjectInfo.ActionSuccess _
            AndAlso BusinessObjectInfo.EventType = BoEventTypes.et_FORM_DATA_ADD AndAlso BusinessObjectInfo.Type = ObjectType.oPurchaseInvoices AndAlso RingParams.Servizi.LeggiBloccoPagamentoDaBpInFattureAcquisto Then
            Try
                BloccoPagamentoDaBp(ServiziXml.GetDocumentEntryFromXml(BusinessObjectInfo.ObjectKey))
            Catch ex As Exception
                ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.Message)
            End Try
        End If
    End Sub

    Friend Shared Sub BloccoPagamentoDaBp(docEntry As Integer)
        Dim doc As SAPbobsCOM.Documents = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices)
        Dim bp As SAPbobsCOM.BusinessPartners = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBusinessPartners)
        Try
            ' If the invoice or its supplier cannot be loaded, or the supplier has no payment
            ' block, nothing is written.
            If doc.GetByKey(docEntry) AndAlso bp.GetByKey(doc.CardCode) AndAlso bp.PaymentBlock = SAPbobsCOM.BoYesNoEnum.tYES Then
                doc.PaymentBlock = SAPbobsCOM.BoYesNoEnum.tYES
                doc.PaymentBlockEntry = bp.PaymentBlockDescription
                ' A nonzero result from Update raises an error carrying the company's last error
                ' code and description.
                If doc.Update() <> 0 Then Throw New ApplicationException(Company.GetLastErrorCode & " " & Company.GetLastErrorDescription)
            End If
        Finally
            ' The release runs in Finally, so both COM objects are freed whether the method ends
            ' by returning, by a failed update or by an exception.
            ComUtils.Release(doc)
            ComUtils.Release(bp)
        End Try
    End Sub

End Class
