' Blocks opening a record whose business partner the current user may not see. Before a
' FORM_DATA_LOAD, the data event handler checks the object type with IsBpBusinessObject and asks
' GetCardCodesFromBo for the BP codes tied to the record. GetCardCodesFromBo either reads a code
' straight from the ObjectKey XML through GetKeyFromXml, or loads the object through the DI API by
' a key taken from that XML and reads its BP field. Every such DI object is passed to ReleaseCom
' once read. If any code is not authorized, the load is cancelled, the user is warned, and the
' form goes back to find mode.
Imports System.Collections.Generic
Imports System.Linq
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi

Partial Public Class CatchAutorBpDataLoad

#Region "Standard Methods"

    ''' <summary>
    ''' Registers the event handlers; a failure is logged and shown instead of being thrown.
    ''' </summary>
    Sub New()
        Try
            SetClass()
        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub
    Private Sub SetClass()
        AddHandlers()
    End Sub

#End Region

    ''' <summary>
    ''' Acts only before the load, because only then does setting BubbleEvent to False stop the
    ''' record from being shown.
    ''' </summary>
    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        Try
            If BusinessObjectInfo.BeforeAction = True Then
                Select Case BusinessObjectInfo.EventType

                    Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD
                        If IsBpBusinessObject(BusinessObjectInfo.Type) Then
                            Dim BpCardCodeList = GetCardCodesFromBo(BusinessObjectInfo.Type, BusinessObjectInfo.ObjectKey)
                            ' An empty list, for example when GetByKey found nothing, lets the
                            ' load go ahead unchecked.
                            If BpCardCodeList.Count > 0 Then
                                For Each BpCardCode In BpCardCodeList
                                    ' Codes are checked in list order, and the first unauthorized
                                    ' one ends the loop; with codes A (allowed) and B (denied),
                                    ' the status bar is cleared for A and the load is then
                                    ' cancelled for B.
                                    If RingParams.AutorizzazioniBp.Abilitate AndAlso Not CurrentUser.IsBpAutorizzato(BpCardCode) Then
                                        BubbleEvent = False
                                        StatusBarMsg("Non si hanno diritti sul Business Partner '" & BpCardCode & "'.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                                        sboApp.MessageBox("Non si hanno diritti sul Business Partner '" & BpCardCode & "'.")
                                        ' After cancelling, the form is switched to find mode so
                                        ' the user can search again.
                                        sboApp.Forms.Item(BusinessObjectInfo.FormUID).Mode = SAPbouiCOM.BoFormMode.fm_FIND_MODE
                                        Exit For
                                    Else
                                        ' An authorized code replaces any earlier status message
                                        ' with an empty one.
                                        StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
                                    End If
                                Next
                            End If
                        End If

                End Select
            End If
        Catch ex As Exception
            ' When restrictions are active for the user, an error while resolving codes also
            ' cancels the load, instead of letting the record open unchecked.
            If RingParams.AutorizzazioniBp.Abilitate AndAlso CurrentUser.RestrizioniBpAttive Then BubbleEvent = False
            StatusBarMsg("Errore durante controllo autorizzazioni Bp.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text of the node at the given path. For example,
    ''' "&lt;DocumentParams&gt;&lt;DocEntry&gt;15&lt;/DocEntry&gt;&lt;/DocumentParams&gt;" with
    ''' "DocumentParams/DocEntry" gives "15". An empty input string gives "".
    ''' </summary>
    Private Function GetKeyFromXml(ByVal xmlString As String, ByVal xmlKey As String) As String
        If xmlString = "" Then Return ""
        Dim KeyXmlDocument As Xml.XmlDocument = New Xml.XmlDocument
        KeyXmlDocument.LoadXml(xmlString)
        ' The value is taken from the first child node, the element's text; an element with no
        ' children gives Nothing here, and the function then returns "".
        Dim KeyNode As Xml.XmlNode = KeyXmlDocument.SelectSingleNode(xmlKey).ChildNodes(0)
        If KeyNode Is Nothing Then Return ""
        Return KeyNode.Value
    End Function

    ''' <summary>
    ''' BusinessObjectInfo.Type is a string, so each enum member is turned into the decimal text of
    ''' its integer value before the comparison; a type is matched only if it is written out in this
    ''' list.
    ''' </summary>
    Private Function IsBpBusinessObject(boType As String) As Boolean
        Select Case boType
            Case CInt(SAPbobsCOM.BoObjectTypes.oBusinessPartners).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oInvoices).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCreditNotes).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oDeliveryNotes).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oReturns).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oOrders).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseReturns).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseOrders).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oQuotations).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oDrafts).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCorrectionPurchaseInvoice).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCorrectionPurchaseInvoiceReversal).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCorrectionInvoice).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCorrectionInvoiceReversal).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oDownPayments).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseDownPayments).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oSpecialPrices).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oContacts).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oBankPages).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oStockTransfer).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oAlternateCatNum).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oSalesOpportunities).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oUserDefaultGroups).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oProductionOrders).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oJournalEntries).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oIncomingPayments).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oVendorPayments).ToString
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Builds the list of BP codes for one object type from its ObjectKey XML. Header-keyed types
    ''' give at most one code, journal entries can give several, and a type with no case here, or a
    ''' lookup that finds no record, gives an empty list.
    ''' </summary>
    Private Function GetCardCodesFromBo(boType As String, objectKey As String) As IList(Of String)
        Dim BpCardCodeList As New List(Of String)
        Select Case boType
            Case CInt(SAPbobsCOM.BoObjectTypes.oBusinessPartners).ToString
                ' The BP key already holds the code, so no DI lookup is needed.
                BpCardCodeList.Add(GetKeyFromXml(objectKey, "BusinessPartnerParams/CardCode"))
                Return BpCardCodeList
            Case CInt(SAPbobsCOM.BoObjectTypes.oInvoices).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCreditNotes).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oDeliveryNotes).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oReturns).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oOrders).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseInvoices).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseDeliveryNotes).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseReturns).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseOrders).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oQuotations).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oDrafts).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCorrectionPurchaseInvoice).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCorrectionPurchaseInvoiceReversal).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCorrectionInvoice).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oCorrectionInvoiceReversal).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oDownPayments).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oPurchaseDownPayments).ToString

                ' All marketing document types, drafts included, share the Documents interface, so
                ' one lookup by DocEntry covers them; the type string picks the object kind.
                Dim DocumentObj As SAPbobsCOM.Documents = Company.GetBusinessObject(boType)
                If DocumentObj.GetByKey(GetKeyFromXml(objectKey, "DocumentParams/DocEntry")) Then
                    BpCardCodeList.Add(DocumentObj.CardCode)
                End If
                ReleaseCom(DocumentObj)
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oIncomingPayments).ToString,
                CInt(SAPbobsCOM.BoObjectTypes.oVendorPayments).ToString

                ' Incoming and vendor payments share the Payments interface and are looked up by
                ' DocEntry.
                Dim PaymentObj As SAPbobsCOM.Payments = Company.GetBusinessObject(CInt(boType))
                If PaymentObj.GetByKey(GetKeyFromXml(objectKey, "PaymentParams/DocEntry")) Then
                    BpCardCodeList.Add(PaymentObj.CardCode)
                End If
                ReleaseCom(PaymentObj)
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oSpecialPrices).ToString
                ' The special-price key carries the BP code directly.
                BpCardCodeList.Add(GetKeyFromXml(objectKey, "SpecialPriceParams/CardCode"))
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oContacts).ToString
                ' A contact is loaded by its ContactCode, and the BP that owns it is used.
                Dim ContactObj As SAPbobsCOM.Contacts = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oContacts)
                If ContactObj.GetByKey(GetKeyFromXml(objectKey, "ContactParams/ContactCode")) Then
                    BpCardCodeList.Add(ContactObj.CardCode)
                End If
                ReleaseCom(ContactObj)
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oBankPages).ToString
                Dim BankAccObj As SAPbobsCOM.BankPages = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBankPages)
                ' Try/Finally releases the object even if the two-part lookup by account code and
                ' sequence throws.
                Try
                    If BankAccObj.GetByKey(GetKeyFromXml(objectKey, "BankPageParams/AccountCode"), GetKeyFromXml(objectKey, "BankPageParams/Sequence")) Then
                        BpCardCodeList.Add(BankAccObj.CardCode)
                    End If
                Finally
                    ReleaseCom(BankAccObj)
                End Try
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oStockTransfer).ToString
                ' A stock transfer's CardCode is read after a lookup by DocEntry.
                Dim StockTransferObj As SAPbobsCOM.StockTransfer = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oStockTransfer)
                If StockTransferObj.GetByKey(GetKeyFromXml(objectKey, "StockTransferParams/DocEntry")) Then
                    BpCardCodeList.Add(StockTransferObj.CardCode)
                End If
                ReleaseCom(StockTransferObj)
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oAlternateCatNum).ToString
                'Stesso problema dell'evento sul caricamento dati. Se si scarica il documento senza salvarlo wl valore di objectKey è false
                If objectKey.Trim <> "" Then BpCardCodeList.Add(GetKeyFromXml(objectKey, "AlternateCatNumParams/CardCode"))
                ' An empty objectKey gives an empty list, so the load is not checked.
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oSalesOpportunities).ToString
                ' An opportunity is loaded by OpprId, and its CardCode is used.
                Dim SalesOppObj As SAPbobsCOM.SalesOpportunities = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oSalesOpportunities)
                If SalesOppObj.GetByKey(GetKeyFromXml(objectKey, "SalesOpportunitiesParams/OpprId")) Then
                    BpCardCodeList.Add(SalesOppObj.CardCode)
                End If
                ReleaseCom(SalesOppObj)
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oUserDefaultGroups).ToString
                Dim UserDefaultGroupsObj As SAPbobsCOM.UserDefaultGroups = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserDefaultGroups)
                If UserDefaultGroupsObj.GetByKey(GetKeyFromXml(objectKey, "UserDefaultGroupParams/Code")) Then
                    ' For user default groups, the BP checked is the one in BPforInvoicePayment.
                    BpCardCodeList.Add(UserDefaultGroupsObj.BPforInvoicePayment)
                End If
                ReleaseCom(UserDefaultGroupsObj)
                Return BpCardCodeList

            ' This type yields no codes.
            Case CInt(SAPbobsCOM.BoObjectTypes.oDeductionTaxHierarchies).ToString
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oProductionOrders).ToString
                Dim ProductionOrdersObj As SAPbobsCOM.ProductionOrders = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oProductionOrders)
                If ProductionOrdersObj.GetByKey(GetKeyFromXml(objectKey, "ProductionOrderParams/AbsoluteEntry")) Then
                    ' Production orders are checked against CustomerCode.
                    BpCardCodeList.Add(ProductionOrdersObj.CustomerCode)
                End If
                ReleaseCom(ProductionOrdersObj)
                Return BpCardCodeList

            Case CInt(SAPbobsCOM.BoObjectTypes.oJournalEntries).ToString
                Dim JournalEntriesObj As SAPbobsCOM.JournalEntries = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oJournalEntries)
                If JournalEntriesObj.GetByKey(GetKeyFromXml(objectKey, "JournalEntryParams/JdtNum")) Then
                    ' Every journal line is visited; a line whose ShortName differs from its
                    ' AccountCode adds that ShortName, so a BP on several lines is added, and
                    ' checked, once per line.
                    For i As Integer = 0 To JournalEntriesObj.Lines.Count - 1
                        JournalEntriesObj.Lines.SetCurrentLine(i)
                        If JournalEntriesObj.Lines.AccountCode <> JournalEntriesObj.Lines.ShortName Then BpCardCodeList.Add(JournalEntriesObj.Lines.ShortName)
                    Next
                End If
                ReleaseCom(JournalEntriesObj)
                Return BpCardCodeList

        End Select
        ' Types with no case above end here with an empty list.
        Return BpCardCodeList
    End Function

    ''' <summary>
    ''' Hands each DI API object from the lookups above to the shared release helper once its data
    ''' has been read.
    ''' </summary>
    Private Sub ReleaseCom(ByVal o As Object)
        PRINOFEN.Common.AppFX.Utils.ComUtils.Release(o)
    End Sub
End Class
