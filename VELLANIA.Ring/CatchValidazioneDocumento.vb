Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

''' <summary>
''' Checks the rows of a document before the client adds or updates it (purchase and sales invoices and credit notes,
''' forms 141, 181, 133, 179): for each row that is no text or subtotal row, its accrual period
''' (ServiziPrimaNota.ValidaDateCompetenzaRateiRisconti: the dates its accrual flag and the settings ask for and, on
''' add, the period its account requires) and its leasing contract (ServiziDocumento.ValidaContrattoLeasing). The first
''' row that fails is reported on the status bar and the save is refused.
''' </summary>
Public Class CatchValidazioneDocumento

    Private Const UID_Mtx_Articolo As String = "38"
    Private Const UID_Mtx_Servizi As String = "39"
    Private Const UID_ColTipoRiga As String = "257"
    Private Const UID_ColRateo As String = "U_BRABENEX_RateoRisc"
    Private Const UID_ColDataInizio As String = "U_BRABENEX_RatDataIni"
    Private Const UID_ColDataFine As String = "U_BRABENEX_RatDataFin"
    Private Const UID_ColContrattoLeasing As String = "U_BRABENEX_ConLeasing"

    Private ReadOnly Form As SAPbouiCOM.Form
    Private ReadOnly FormUniqueID As String

    Public Sub New(ByVal formUID As String)
        Try
            FormUniqueID = formUID
            Form = sboApp.Forms.Item(FormUniqueID)
            AddHandlers()
        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

    Private Sub AddHandlers()
        AddHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        AddHandler AddOn.sboApp.FormDataEvent, AddressOf SBO_Application_FormDataEvent
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler AddOn.sboApp.ItemEvent, AddressOf SBO_Application_ItemEvent
        RemoveHandler AddOn.sboApp.FormDataEvent, AddressOf SBO_Application_FormDataEvent
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction AndAlso pVal.EventType = BoEventTypes.et_FORM_UNLOAD Then
            RemoveHandlers()
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        If BusinessObjectInfo.FormUID = FormUniqueID AndAlso BusinessObjectInfo.BeforeAction Then
            Select Case BusinessObjectInfo.EventType
                Case BoEventTypes.et_FORM_DATA_ADD, BoEventTypes.et_FORM_DATA_UPDATE
                    Try
                        Dim messaggio = Valida(TipoDocumento(BusinessObjectInfo.Type), BusinessObjectInfo.EventType = BoEventTypes.et_FORM_DATA_ADD)
                        If messaggio <> "" Then
                            StatusBarMsg(messaggio, BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                            BubbleEvent = False
                        End If
                    Catch ex As Exception
                        ServiziLog.LogException(ex)
                        sboApp.MessageBox(ex.Message)
                        BubbleEvent = False
                    End Try
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The type of the document saved: a draft (112) is saved from the form of its document and is checked as that document.
    ''' </summary>
    Private Function TipoDocumento(tipo As String) As SAPbobsCOM.BoObjectTypes
        If CInt(tipo) <> SAPbobsCOM.BoObjectTypes.oDrafts Then Return CType(CInt(tipo), SAPbobsCOM.BoObjectTypes)
        Select Case Form.TypeEx
            Case "141" : Return SAPbobsCOM.BoObjectTypes.oPurchaseInvoices
            Case "181" : Return SAPbobsCOM.BoObjectTypes.oPurchaseCreditNotes
            Case "133" : Return SAPbobsCOM.BoObjectTypes.oInvoices
            Case Else : Return SAPbobsCOM.BoObjectTypes.oCreditNotes
        End Select
    End Function

    ''' <summary>
    ''' The message of the first row that fails, "" when every row passes.
    ''' </summary>
    Private Function Valida(objType As SAPbobsCOM.BoObjectTypes, crea As Boolean) As String
        Dim mtxArt As Matrix = Form.Items.Item(UID_Mtx_Articolo).Specific
        Dim mtx As Matrix = If(mtxArt.Item.Visible, mtxArt, DirectCast(Form.Items.Item(UID_Mtx_Servizi).Specific, Matrix))
        Dim colConto = ColonnaDi(mtx, "AcctCode")

        For riga As Integer = 1 To mtx.RowCount
            If mtx Is mtxArt AndAlso Valore(mtx, UID_ColTipoRiga, riga) <> "" Then Continue For

            Dim conto = If(colConto Is Nothing, "", Valore(mtx, colConto, riga))
            Dim rateo = Valore(mtx, UID_ColRateo, riga) = "Y"
            Dim dataInizio = AddOn.StringToNullableDate(Testo(mtx, UID_ColDataInizio, riga))
            Dim dataFine = AddOn.StringToNullableDate(Testo(mtx, UID_ColDataFine, riga))

            If Not ServiziPrimaNota.ValidaDateCompetenzaRateiRisconti(crea, conto, rateo, dataInizio, dataFine) Then
                Return $"Riga {riga}: {ServiziPrimaNota.MessaggioValidazione}"
            End If
            If Not ServiziDocumento.ValidaContrattoLeasing(objType, Valore(mtx, UID_ColContrattoLeasing, riga)) Then
                Return $"Riga {riga}: {ServiziDocumento.MessaggioValidazione}"
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The column bound to a field of the rows' table, Nothing when the matrix shows none.
    ''' </summary>
    Friend Shared Function ColonnaDi(mtx As Matrix, campo As String) As String
        For i As Integer = 0 To mtx.Columns.Count - 1
            If mtx.Columns.Item(i).DataBind.Alias = campo Then Return mtx.Columns.Item(i).UniqueID
        Next
        Return Nothing
    End Function

    Friend Shared Function Valore(mtx As Matrix, colonna As String, riga As Integer) As String
        Dim cella = mtx.Columns.Item(colonna).Cells.Item(riga).Specific
        If TypeOf cella Is SAPbouiCOM.ComboBox Then
            Dim selezionato = DirectCast(cella, SAPbouiCOM.ComboBox).Selected
            Return If(selezionato Is Nothing, "", selezionato.Value)
        End If
        Return DirectCast(cella, EditText).Value
    End Function

    Friend Shared Function Testo(mtx As Matrix, colonna As String, riga As Integer) As String
        Return DirectCast(mtx.Columns.Item(colonna).Cells.Item(riga).Specific, EditText).String
    End Function

End Class
