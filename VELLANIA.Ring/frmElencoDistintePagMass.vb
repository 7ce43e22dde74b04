' Shows a list of mass-payment batches ("distinte") of one payment type and reports the one the
' user picks. The constructor builds the form from an embedded XML resource, wires its controls,
' binds the filter checkbox and registers event filters and handlers. Pressing the checkbox
' reloads the grid through SetData and CaricaGriglia, querying ServiziDistintaPagamentoMassivo
' with the checkbox state. OK raises DistintaSelezionata with the selected row's Id and closes the
' form. Unloading the form removes the filters and handlers. When an owner UID is set, events from
' the owner form are redirected to this one.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.XmlStructure

Partial Public Class frmElencoDistintePagMass

    ''' <summary>
    ''' Evaluates to "BRABENEX_ElencoDistintePagMass". It is used both as the form type and as the
    ''' key for adding and removing event filters, so those calls must keep the same value.
    ''' </summary>
    Private FORM_TYPE As String = String.Format("{0}_ElencoDistintePagMass", "BRABENEX")

    Private Const UID_grdDoc As String = "grdDoc"

    Private Const UID_ColIdIstinta As String = "IdDist"
    Private Const UID_ColDataCreazione As String = "DataCre"
    Private Const UID_ColDataEsecuzione As String = "DataRiEs"
    Private Const UID_ColContoBancaInterna As String = "ContoBanIn"
    Private Const UID_ColBloccata As String = "Blocc"
    Private Const UID_ColChiusa As String = "Chiusa"

    Private Const UID_chkSoloAperte As String = "5"

    Private Const UID_cmdOK As String = "cmdOk"

    Private grdDoc As SAPbouiCOM.Grid
    Private chkSoloAperte As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    Private _TipoPagamento As BO.DistintaPagamentoMassivo.EnTipoPagamento

    Private _OwnerUID As String = ""

    Friend Event DistintaSelezionata(sender As frmElencoDistintePagMass, idDistinta As String)

    ''' <summary>
    ''' The payment type is stored before the form is built because every later reload passes it to
    ''' the query. Any failure is logged and shown in a message box instead of being thrown, so the
    ''' caller can still get an instance whose Form is Nothing; Show checks for that case.
    ''' </summary>
    Public Sub New(tipoPagamento As BO.DistintaPagamentoMassivo.EnTipoPagamento)
        MyBase.New()
        Me._TipoPagamento = tipoPagamento
        Try
            CreateForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID

            SetForm()

            Me.chkSoloAperte.Checked = True

            Form.Freeze(False)

        Catch ex As Exception

            ServiziLog.LogException(ex)

            sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))

        End Try

    End Sub

    Private Sub CreateForm()

        ' imposta il FormCreationParams
        Dim fcp As SAPbouiCOM.FormCreationParams
        fcp = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        fcp.FormType = FORM_TYPE
        fcp.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ElencoDistintePagMass)
        ' Each instance gets a newly generated UniqueID. The item event handler uses it, kept in
        ' FormUniqueID, to tell this form's events apart from those of other forms.
        fcp.UniqueID = AddOn.GenerateFormUID()

        ' crea la form
        Form = sboApp.Forms.AddEx(fcp)

    End Sub

    Public Sub Show()

        If Form IsNot Nothing Then
            UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If

    End Sub

    Public Sub SetOwner(ownerUID As String)
        _OwnerUID = ownerUID
    End Sub

    Private Sub SetForm()


        SetControls()

        SetUDSAndBind()

        SetEventFilters()

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)

    End Sub

    Private Sub SetControls()

        chkSoloAperte = Form.Items.Item(UID_chkSoloAperte).Specific
        grdDoc = Form.Items.Item(UID_grdDoc).Specific

    End Sub

    Private Sub SetUDSAndBind()

        ' The checkbox is backed by a one-character user data source, which holds its checked
        ' state.
        AddOn.AddUDSAndBind(Form, UID_chkSoloAperte, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

    End Sub

    Private Sub SetData(tipoPagamento As BO.DistintaPagamentoMassivo.EnTipoPagamento, soloAperte As Boolean)

        AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

        ' The form stays frozen during the query and grid reload, and the Finally block always
        ' unfreezes it, even when GetDistinte or loading the grid throws.
        Form.Freeze(True)
        Try

            Dim distinte = ServiziDistintaPagamentoMassivo.GetDistinte(tipoPagamento, soloAperte)

            CaricaGriglia(distinte)

            If grdDoc.Rows.Count = 0 Then
                AddOn.StatusBarMsg("Nessun distinta trovata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            Else
                AddOn.StatusBarMsg("Operazione terminata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If

        Catch ex As Exception

            ServiziLog.LogException(ex)
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.ToString)

        Finally
            Form.Freeze(False)

        End Try

    End Sub


    ''' <summary>
    ''' Builds a serializable table whose Uid matches the grid's own data table, so the XML loads
    ''' into that table. A batch with Bloccata = True and Chiusa = False becomes a row with "Y" and
    ''' "N" in those columns.
    ''' </summary>
    Private Sub CaricaGriglia(distinte As IList(Of BO.DistintaPagamentoMassivo))

        Dim dt As New B1DataTableStructure.DataTable
        dt.Uid = grdDoc.DataTable.UniqueID

        For Each distinta In distinte
            Dim row As New B1DataTableStructure.Row

            row.AddCell(UID_ColIdIstinta, distinta.Id)
            row.AddCell(UID_ColDataCreazione, distinta.DataCreazione)
            ' With no requested execution date, the cell is left out, so that column stays empty
            ' for the row.
            If distinta.DataRichiestaEsecuzionePagamento.HasValue Then
                row.AddCell(UID_ColDataEsecuzione, distinta.DataRichiestaEsecuzionePagamento)
            End If
            row.AddCell(UID_ColContoBancaInterna, distinta.CodiceContoCoGeBancaInterna)
            row.AddCell(UID_ColBloccata, If(distinta.Bloccata, "Y", "N"))
            row.AddCell(UID_ColChiusa, If(distinta.Chiusa, "Y", "N"))

            dt.Rows.Add(row)

        Next

        ' dxs_DataOnly replaces the rows and keeps the column definitions already in the grid's
        ' data table.
        grdDoc.DataTable.LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly, dt.Serialize())

        ResizeColumns()

    End Sub

    Private Sub ResizeColumns()

        grdDoc.AutoResizeColumns()

    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        ' The owner check runs before the BeforeAction test, so any event from the owner form
        ' brings this form to the front and is cancelled. The owner cannot be used while this list
        ' is open.
        If _OwnerUID <> "" AndAlso pVal.FormUID = _OwnerUID Then
            Form.Select()
            BubbleEvent = False
        End If

        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction Then

            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                    Select Case pVal.ItemUID
                        Case UID_chkSoloAperte
                            SetData(_TipoPagamento, chkSoloAperte.Checked)
                        Case UID_cmdOK
                            Manage_cmdOK_Click()

                    End Select

                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD

                    RemoveFilters()

            End Select

        End If

    End Sub

    Private Sub Manage_cmdOK_Click()

        If grdDoc.Rows.SelectedRows.Count > 0 Then

            ' The selected index is a grid row, which GetDataTableRowIndex maps to the underlying
            ' data table row before the Id is read. For example, after sorting, grid row 0 may be
            ' data table row 3.
            Dim rowIndex = grdDoc.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_RowOrder)
            Dim idDistinta As String = grdDoc.DataTable.GetValue(UID_ColIdIstinta, grdDoc.GetDataTableRowIndex(rowIndex))

            RaiseEvent DistintaSelezionata(Me, idDistinta)

        End If

        ' The form closes even when no row is selected, and in that case no event is raised.
        Me.Close()

    End Sub


    Private Sub RemoveFilters()

        AddOn.RemoveEventFilters(FORM_TYPE)
        RemoveHandlers()

    End Sub

    Private Sub SetEventFilters()

        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_CLICK, FORM_TYPE, UID_grdDoc)
        AddHandlers()

    End Sub

    Public Sub Close()
        Form.Close()

    End Sub


End Class
