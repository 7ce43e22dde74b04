' Offers to record bank charges after a payment is added from the watched payment form, and
' pre-fills the form that opens for them. After a successful add, the data event reads the new
' DocEntry into CurrentDocId. If charges are enabled for this payment direction and the user
' agrees, it sets CompilaCampi and activates menu "1540". The item event fills a form of type
' "392" only if that form loads while the flag is set, which is during the ActivateMenuItem call,
' because the Finally block clears the flag as soon as the call returns.
Imports System.Xml
Imports VELLANIA.Ring.BO
Imports VELLANIA.Common

Partial Public Class CatchPagamentiOneriBancari

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    ''' <summary>
    ''' True only while the menu activation in the data event runs. It stops a "392" form that the
    ''' user opens later from being filled.
    ''' </summary>
    Private CompilaCampi As Boolean
    ''' <summary>
    ''' Set from the object key of the last successful add, and read back by CompilaCampiPrimaNota
    ''' to load that payment.
    ''' </summary>
    Private CurrentDocId As Integer

    ''' <summary>
    ''' Chooses both the enabling parameter in DomandaInserimentoOneri and whether incoming or
    ''' vendor payments are loaded.
    ''' </summary>
    Private _DirezionePagamento As EnDirezionePagamento

#Region "Costruttore"
    Public Sub New(ByVal formUID As String, ByVal direzionePagamento As EnDirezionePagamento)

        Try

            FormUniqueID = formUID

            _DirezionePagamento = direzionePagamento

            Form = AddOn.sboApp.Forms.Item(FormUniqueID)

            ' The form stays frozen while controls and handlers are set up. On an exception, the
            ' error is logged and shown instead of being raised to the caller.
            Form.Freeze(True)

            SetForm()

            Form.Freeze(False)

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString())
        End Try

    End Sub

    Private Sub SetForm()

        SetControls()
        SetUDSAndBind()
        AddHandlers()

    End Sub

    Private Sub SetControls()

    End Sub

    Private Sub SetUDSAndBind()

    End Sub

#End Region

#Region "Eventi"

    ''' <summary>
    ''' The first block reacts to any form, not just this one, because the menu opens a separate
    ''' form. The second block handles only this form's own events.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If CompilaCampi Then

            If Not pVal.BeforeAction Then

                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_FORM_LOAD

                        ' "392" is matched against the extended form type of whichever form just
                        ' loaded.
                        If pVal.FormTypeEx = "392" Then

                            Try
                                CompilaCampiPrimaNota(pVal.FormUID)
                            Catch ex As Exception
                                Common.Servizi.ServiziLog.LogException(ex)
                                AddOn.sboApp.MessageBox(ex.ToString())
                            End Try

                        End If

                End Select

            End If

        End If

        'Gestione dell'evento
        If pVal.FormUID = FormUniqueID Then

            If Not pVal.BeforeAction Then

                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        ' Once this form closes, the handlers are detached, so a closed form never
                        ' reacts to later events.
                        RemoveHandlers()

                End Select

            End If

        End If

    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)

        ' A Static local keeps its value between calls. If the add event is raised again with the
        ' same DocEntry, the user is not asked a second time.
        Static UltimoDocId As Integer

        If BusinessObjectInfo.FormUID = FormUniqueID Then

            If Not BusinessObjectInfo.BeforeAction Then

                If BusinessObjectInfo.ActionSuccess Then

                    Select Case BusinessObjectInfo.EventType

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_ADD

                            CurrentDocId = GetDocIdFromXml(BusinessObjectInfo.ObjectKey)

                            If CurrentDocId <> UltimoDocId Then

                                UltimoDocId = CurrentDocId

                                If DomandaInserimentoOneri() = True Then

                                    If AddOn.sboApp.MessageBox("Si desidera inserire gli oneri bancari ?", , "Si", "No") = 1 Then
                                        Try

                                            CompilaCampi = True

                                            AddOn.sboApp.ActivateMenuItem("1540")

                                        Catch ex As Exception
                                            Common.Servizi.ServiziLog.LogException(ex)
                                            AddOn.sboApp.MessageBox(ex.ToString())
                                        Finally
                                            ' Clearing the flag here means a failed or cancelled
                                            ' activation cannot leave later forms being filled
                                            ' automatically.
                                            CompilaCampi = False
                                        End Try
                                    End If

                                End If

                            End If

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_UPDATE

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_DELETE

                        Case SAPbouiCOM.BoEventTypes.et_FORM_DATA_LOAD

                    End Select

                End If

            End If

        End If

    End Sub

#End Region

#Region "Metodi di Utility"

    Private Function DomandaInserimentoOneri() As Boolean

        ' Only the flag that matches this instance's direction counts; the flag for the other
        ' direction is ignored.
        If (_DirezionePagamento = EnDirezionePagamento.Entrata And RingParams.OneriBancari.AbilitaPerPagamentiEntrata) Or (_DirezionePagamento = EnDirezionePagamento.Uscita And RingParams.OneriBancari.AbilitaPerPagamentiUscita) Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub CompilaCampiPrimaNota(ByVal formUID As String)

        Dim IncPay As SAPbobsCOM.Payments

        Select Case _DirezionePagamento

            Case EnDirezionePagamento.Entrata

                IncPay = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oIncomingPayments)

            Case EnDirezionePagamento.Uscita

                IncPay = Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oVendorPayments)

        End Select

        ' If the key was -1 (empty object key) or the payment is missing, only a status bar error
        ' is shown.
        If IncPay.GetByKey(CurrentDocId) Then

            Dim form = AddOn.sboApp.Forms.Item(formUID)

            ' Dates are written as yyyyMMdd, the text form the date fields accept.
            CType(form.Items.Item("6").Specific, SAPbouiCOM.EditText).Value = IncPay.DocDate.ToString("yyyyMMdd")

            'Data scadenza
            CType(form.Items.Item("102").Specific, SAPbouiCOM.EditText).Value = IncPay.DueDate.ToString("yyyyMMdd")

            'Nr operazione
            CType(form.Items.Item("7").Specific, SAPbouiCOM.EditText).Value = IncPay.DocNum.ToString()

            'Riferimento
            CType(form.Items.Item("8").Specific, SAPbouiCOM.EditText).Value = IncPay.CounterReference

            'Causale primanota
            Try
                ' If the configured value is not in the combo, the exception is swallowed and the
                ' field keeps its current value.
                CType(form.Items.Item("9").Specific, SAPbouiCOM.ComboBox).SelectExclusive(RingParams.OneriBancari.CausalePrimaNota, SAPbouiCOM.BoSearchKey.psk_ByValue)
            Catch ex As Exception

            End Try

            'Commento
            Dim commento As String = CType(form.Items.Item("10").Specific, SAPbouiCOM.EditText).Value

            ' The existing comment is joined with the card name and padded with 50 spaces, so the
            ' cut that follows never runs past the end. For example, "Oneri" with card name
            ' "Cliente A" becomes "Oneri Cliente A" after cutting and trimming. Any text beyond 50
            ' characters is dropped.
            commento = commento & " " & IncPay.CardName & Space(50)
            commento = commento.Substring(0, 50).TrimEnd()

            CType(form.Items.Item("10").Specific, SAPbouiCOM.EditText).Value = commento

            'Risquadro
            CType(form.Items.Item("39").Specific, SAPbouiCOM.EditText).Value = IncPay.TransferAccount

        Else
            AddOn.StatusBarMsg("Pagamento non trovato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
        End If

    End Sub

    Private Function GetDocIdFromXml(ByVal xmlString As String) As Integer

        If xmlString = "" Then
            Return -1
        End If

        Dim doc As XmlDocument = New XmlDocument()
        doc.LoadXml(xmlString)

        ' The object key is XML whose PaymentParams/DocEntry element holds the key as its text
        ' child. For example, a DocEntry text of "125" gives 125.
        Dim node As XmlNode = doc.SelectSingleNode("PaymentParams/DocEntry").ChildNodes(0)

        If node Is Nothing Then
            Return -1
        Else
            ' The text value is converted to Integer by VB's implicit conversion.
            Return node.Value
        End If

    End Function

#End Region

#Region "Nostri Enums"

    Public Enum EnDirezionePagamento
        Entrata = 0
        Uscita = 1
    End Enum

#End Region

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)

    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)

    End Sub

End Class
