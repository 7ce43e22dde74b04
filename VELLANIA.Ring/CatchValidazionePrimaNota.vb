Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

''' <summary>
''' Checks the rows of a journal entry before the client adds or updates it (form 392): the accrual period of each
''' row (ServiziPrimaNota.ValidaDateCompetenzaRateiRisconti: the dates its accrual flag and the settings ask for and,
''' on add, the period its account requires). The first row that fails is reported on the status bar and the save is
''' refused.
''' </summary>
Public Class CatchValidazionePrimaNota

    ''' <summary>
    ''' These are the UIDs of the journal entry rows matrix and its user-field columns. Valida looks
    ''' the cells up by them, so a column missing from the form makes the lookup throw, and the
    ''' handler then refuses the save.
    ''' </summary>
    Private Const UID_Mtx As String = "76"
    Private Const UID_ColRateo As String = "U_BRABENEX_Rateo"
    Private Const UID_ColDataInizio As String = "U_BRABENEX_RatDataIni"
    Private Const UID_ColDataFine As String = "U_BRABENEX_RatDataFin"

    Private ReadOnly Form As SAPbouiCOM.Form
    Private ReadOnly FormUniqueID As String

    Public Sub New(ByVal formUID As String)
        ' If the form lookup throws, AddHandlers is never reached, so the instance stays detached
        ' and checks nothing.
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
            ' Only this form's after-action unload detaches the handlers, releasing the instance.
            RemoveHandlers()
        End If
    End Sub

    Private Sub SBO_Application_FormDataEvent(ByRef BusinessObjectInfo As SAPbouiCOM.BusinessObjectInfo, ByRef BubbleEvent As Boolean)
        ' Only the before-action of this form's add or update is handled. Setting BubbleEvent to
        ' False at this point stops the client from saving.
        If BusinessObjectInfo.FormUID = FormUniqueID AndAlso BusinessObjectInfo.BeforeAction Then
            Select Case BusinessObjectInfo.EventType
                Case BoEventTypes.et_FORM_DATA_ADD, BoEventTypes.et_FORM_DATA_UPDATE
                    Try
                        ' crea is True only for an add, so the check can tell a new entry from an
                        ' update.
                        Dim messaggio = Valida(BusinessObjectInfo.EventType = BoEventTypes.et_FORM_DATA_ADD)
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
    ''' Returns "" when every row passes or the matrix has no rows. Otherwise it returns "Riga n: "
    ''' plus the check's message for the first failing row: if row 3 fails, the result starts "Riga
    ''' 3: " and rows 4 onward are not read.
    ''' </summary>
    Private Function Valida(crea As Boolean) As String
        Dim mtx As Matrix = Form.Items.Item(UID_Mtx).Specific
        ' The account column is found by its data binding alias, not by a UID. When no column
        ' binds Account, each row is checked with "" as its account.
        Dim colConto = CatchValidazioneDocumento.ColonnaDi(mtx, "Account")

        For riga As Integer = 1 To mtx.RowCount
            Dim conto = If(colConto Is Nothing, "", CatchValidazioneDocumento.Valore(mtx, colConto, riga))
            ' The flag counts only when the cell is exactly "Y"; a combo box with nothing selected
            ' reads as "" and so as False.
            Dim rateo = CatchValidazioneDocumento.Valore(mtx, UID_ColRateo, riga) = "Y"
            ' The dates are taken from the cells' displayed text rather than their value and are
            ' converted by StringToNullableDate.
            Dim dataInizio = AddOn.StringToNullableDate(CatchValidazioneDocumento.Testo(mtx, UID_ColDataInizio, riga))
            Dim dataFine = AddOn.StringToNullableDate(CatchValidazioneDocumento.Testo(mtx, UID_ColDataFine, riga))

            If Not ServiziPrimaNota.ValidaDateCompetenzaRateiRisconti(crea, conto, rateo, dataInizio, dataFine) Then
                ' MessaggioValidazione is read right after the failing call, so the message
                ' describes this row.
                Return $"Riga {riga}: {ServiziPrimaNota.MessaggioValidazione}"
            End If
        Next
        Return ""
    End Function

End Class
