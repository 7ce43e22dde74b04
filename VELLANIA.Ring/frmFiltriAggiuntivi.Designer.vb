Imports VELLANIA.Common
Imports VELLANIA.Common.UI

Partial Public Class frmFiltriAggiuntivi

#Region "UID"

    Dim FORM_TYPE As String = FORM_TYPE_FILTRI_AGGIUNTIVI

    Private Const UID_OwnerGrid = "3"
    Private Const UID_OwnerColDocEntry = "1"
    Private Const UID_OwnerColObjType = "3"

    Private UID_grdRaggruppamento As String = "grdRaggr"
    Private UID_optPagamentoBloccatoTutti As String = "optTutti"
    Private UID_optPagamentoBloccatoSi As String = "optSoloBlo"
    Private UID_optPagamentoBloccatoNo As String = "optSoloNoB"
    Private UID_optConaiTutti As String = "optConaiTu"
    Private UID_optConaiSi As String = "optConaiSi"
    Private UID_optConaiNo As String = "optConaiNo"
    Private UID_cmdOk As String = "cmdOk"

    'colonne grdRaggruppamento
    Private Const UID_ColCodiceRaggruppamento = "CodRag"
    Private Const UID_ColDescrizioneRaggruppamento = "DesRag"
    Private Const UID_ColSel = "Sel"

#End Region

#Region "Controlli"

    Private grdRaggruppamento As SAPbouiCOM.Grid
    Private optPagamentoBloccatoTutti As SAPbouiCOM.OptionBtn
    Private optPagamentoBloccatoSi As SAPbouiCOM.OptionBtn
    Private optPagamentoBloccatoNo As SAPbouiCOM.OptionBtn
    Private optConaiTutti As SAPbouiCOM.OptionBtn
    Private optConaiSi As SAPbouiCOM.OptionBtn
    Private optConaiNo As SAPbouiCOM.OptionBtn

#End Region

#Region "Membri della classe"

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    Private UID_OwnerForm As String

#End Region

#Region "Costruttori"

    Public Sub New(ByVal ownerFormUID As String, docs As IList(Of BO.Documento))
        MyBase.New()

        Me.UID_OwnerForm = ownerFormUID
        Me._Docs = docs

        'creazione maschera
        Try

            CreateForm()

            Me.Form.Freeze(True)

            Me.FormUniqueID = Me.Form.UniqueID

            'inizializzazioni generali
            SetForm()

            optPagamentoBloccatoTutti.Selected = True
            optConaiTutti.Selected = True

            Me.SetData(Me._Docs)

            Me.Form.Freeze(False)

            Common.AddOn.StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

        Catch ex As Exception

            Common.Servizi.ServiziLog.LogException(ex)

            Common.AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))

        End Try

    End Sub

#End Region

#Region "CreateForm"

    Private Sub CreateForm()

        Dim formCreationParams As SAPbouiCOM.FormCreationParams
        formCreationParams = Common.AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)

        formCreationParams.FormType = FORM_TYPE
        formCreationParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.FiltriAggiuntiviPianoConti)
        formCreationParams.UniqueID = Common.AddOn.GenerateFormUID

        Me.Form = Common.AddOn.sboApp.Forms.AddEx(formCreationParams)

    End Sub

#End Region

#Region "Eventi pubblici"

    Public Sub Show()
        If Not Me.Form Is Nothing Then
            Centra()
            Me.Form.Visible = True
        End If
    End Sub

#End Region

#Region "Centraura form"

    Private Sub Centra()

        Me.Form.Left = (Common.AddOn.sboApp.Desktop.Width - Me.Form.Width) \ 2
        Me.Form.Top = (Common.AddOn.sboApp.Desktop.Height - Me.Form.Height) \ 4

    End Sub

#End Region

#Region "Inizializzazione form"

    Private Sub SetForm()

        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        AddHandlers()

        Me.Form.EnableMenu("1282", False)
        Me.Form.EnableMenu("1281", False)

        Me.Form.Settings.Enabled = False

    End Sub

    Private Sub SetControls()

        grdRaggruppamento = Me.Form.Items.Item(UID_grdRaggruppamento).Specific
        optPagamentoBloccatoTutti = Me.Form.Items.Item(UID_optPagamentoBloccatoTutti).Specific
        optPagamentoBloccatoSi = Me.Form.Items.Item(UID_optPagamentoBloccatoSi).Specific
        optPagamentoBloccatoNo = Me.Form.Items.Item(UID_optPagamentoBloccatoNo).Specific
        optPagamentoBloccatoSi.GroupWith(UID_optPagamentoBloccatoNo)
        optPagamentoBloccatoSi.GroupWith(UID_optPagamentoBloccatoTutti)
        optConaiTutti = Me.Form.Items.Item(UID_optConaiTutti).Specific
        optConaiSi = Me.Form.Items.Item(UID_optConaiSi).Specific
        optConaiNo = Me.Form.Items.Item(UID_optConaiNo).Specific
        optConaiTutti.GroupWith(UID_optConaiSi)
        optConaiTutti.GroupWith(UID_optConaiNo)

    End Sub

    Private Sub SetUDSAndBind()

        Common.AddOn.AddUDSAndBind(Me.Form, UID_optPagamentoBloccatoSi, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        Common.AddOn.AddUDSAndBind(Me.Form, UID_optPagamentoBloccatoNo, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        Common.AddOn.AddUDSAndBind(Me.Form, UID_optPagamentoBloccatoTutti, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        Common.AddOn.AddUDSAndBind(Me.Form, UID_optConaiTutti, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        Common.AddOn.AddUDSAndBind(Me.Form, UID_optConaiSi, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        Common.AddOn.AddUDSAndBind(Me.Form, UID_optConaiNo, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

    End Sub

    Private Sub SetEventFilters()

        Common.AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)

    End Sub

    Private Sub RemoveFilters()

        Common.AddOn.RemoveEventFilters(FORM_TYPE)

    End Sub

#End Region

#Region "Gestione Classi E Cartelle"

    Private _Docs As IList(Of BO.Documento)

    ''' <summary>
    ''' Carica i dati
    ''' </summary>
    ''' <param name="docs"></param>
    Private Sub SetData(ByVal docs As IList(Of BO.Documento))

        Try

            Dim raggruppamenti As IList(Of BO.RaggruppamentoPianoConti) = DAL.RaggruppamentoPianoContiDM.GetDocumentiRaggruppati(docs)

            With Me.grdRaggruppamento.DataTable
                .Rows.Clear()
                .Rows.Add(raggruppamenti.Count)
                For i As Integer = 0 To raggruppamenti.Count - 1
                    .SetValue(Me.UID_ColCodiceRaggruppamento, i, raggruppamenti(i).Codice)
                    .SetValue(Me.UID_ColDescrizioneRaggruppamento, i, raggruppamenti(i).Descrizione)
                Next
            End With

        Catch ex As Exception

            Common.Servizi.ServiziLog.LogException(ex)

            Common.AddOn.sboApp.MessageBox(ex.ToString)

        End Try

    End Sub

#End Region

#Region "Eventi Form"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID <> Me.FormUniqueID Then Exit Sub

        If pVal.BeforeAction Then

            Select Case pVal.EventType

                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        Case Me.UID_cmdOk : Manage_cmdOK_Click()

                    End Select

            End Select

        Else

            Select Case pVal.EventType

                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD

                    RemoveFilters()
                    RemoveHandlers()

            End Select

        End If

    End Sub

#End Region

#Region "cmdOk_Click"

    Private Sub Manage_cmdOK_Click()

        If ControllaDati() Then

            Try

                Common.AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

                ApplicaFiltri()

                Me.Close()

                Common.AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)

            Catch ex As Exception

                Common.AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                Common.Servizi.ServiziLog.LogException(ex)
                Common.AddOn.sboApp.MessageBox(ex.Message)


            End Try

        End If

    End Sub

    Private Function ControllaDati() As Boolean

        Return True

    End Function

    Private Sub ApplicaFiltri()

        Dim docsFiltrati As IList(Of BO.Documento) = GetDocumentiFiltro()
        EliminaRighe(docsFiltrati)

    End Sub

    Private Function GetDocumentiFiltro() As IList(Of BO.Documento)

        Dim codiciRaggruppamento As List(Of String) = New List(Of String)
        Dim filtroPagamentoBloccato As Boolean? = Nothing
        Dim filtroConai As Boolean? = Nothing

        With Me.grdRaggruppamento.DataTable
            For i As Integer = 0 To .Rows.Count - 1
                If .GetValue(Me.UID_ColSel, i).ToString = "Y" Then
                    codiciRaggruppamento.Add(.GetValue(Me.UID_ColCodiceRaggruppamento, i).ToString)
                End If
            Next
        End With

        If codiciRaggruppamento.Count = 0 Then codiciRaggruppamento = Nothing
        If optPagamentoBloccatoSi.Selected Then filtroPagamentoBloccato = True
        If optPagamentoBloccatoNo.Selected Then filtroPagamentoBloccato = False
        If optConaiSi.Selected Then filtroConai = True
        If optConaiNo.Selected Then filtroConai = False

        Return DAL.DocumentoDM.FiltroAggiuntivo(Me._Docs, codiciRaggruppamento, filtroPagamentoBloccato, filtroConai)
    End Function

    Private Sub EliminaRighe(ByVal docs As IList(Of BO.Documento))

        Dim frm As SAPbouiCOM.Form
        Dim mtOwner As SAPbouiCOM.Matrix
        Dim txtDocEntryOwner As SAPbouiCOM.EditText
        Dim docEntryOwner As String
        Dim txtObjTypeOwner As SAPbouiCOM.EditText
        Dim objTypeOwner As String

        Try
            frm = Common.AddOn.sboApp.Forms.Item(UID_OwnerForm)
        Catch ex As Exception
            Throw New ApplicationException("La form chiamante è stata chiusa.")
        End Try

        frm.Freeze(True)

        Try

            mtOwner = frm.Items.Item(UID_OwnerGrid).Specific

            For i As Integer = mtOwner.RowCount To 1 Step -1

                'DocEntry
                txtDocEntryOwner = mtOwner.Columns.Item(UID_OwnerColDocEntry).Cells.Item(i).Specific

                docEntryOwner = txtDocEntryOwner.Value

                If docEntryOwner.Length > 0 Then

                    'ObjType
                    txtObjTypeOwner = mtOwner.Columns.Item(UID_OwnerColObjType).Cells.Item(i).Specific

                    objTypeOwner = txtObjTypeOwner.Value

                    If docs.Where(Function(d As BO.Documento) d.DocEntry = CInt(docEntryOwner) And d.ObjectType = objTypeOwner).Count = 0 Then
                        mtOwner.DeleteRow(i)
                    End If

                End If

            Next

        Catch ex As Exception

            Throw


        Finally

            frm.Freeze(False)

        End Try

    End Sub

#End Region

#Region "Chiudi maschera"

    Public Sub Close()

        Me.Form.Close()

    End Sub

#End Region


End Class
