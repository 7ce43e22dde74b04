' Implements a SAP Business One dialog that turns a list of outgoing bulk payments, received in
' the constructor and kept in _Rate, into a SEPA payment file. The constructor builds the form
' from an XML resource, binds user datasources, picks up the controls, registers event filters and
' handlers, fills the combos and restores the saved grouping choice. The item-event handler then
' drives the rest: pressing OK validates the fields, asks for confirmation, generates the file,
' closes the form and raises FileSepaGenerato. Closing the form saves the grouping choice, and
' unloading it removes the filters and handlers.
Imports VELLANIA.Common

Partial Friend Class frmPagamentiMassiviUscitaCreaFileSepa
    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_PAGAMENTI_MASSIVI_USCITA_FILE_SEPA

    ''' <summary>
    ''' Item UIDs must match the items defined in the form XML resource; SetUDSAndBind and
    ''' SetControls both look items up by these constants.
    ''' </summary>
    Private Const UID_txtDataEsecuzione = "txtDataEs"
    Private Const UID_cboMetodoPagamento = "cboMetPag"
    Private Const UID_chkAddebitoCumulativo = "chkAddCul"
    Private Const UID_cboBancaInterna = "cboBanca"
    Private Const UID_cboCausale = "24"
    Private Const UID_optRgpNessuno = "23"
    Private Const UID_optRgpDocumento = "1000006"
    Private Const UID_optRgpFornitore = "25"
    Private Const UID_txtCausaleDescrittiva = "1000004"

    Private Const UID_cmdOk = "cmdOk"

#Region "Controls"

    Private txtDataEsecuzione As SAPbouiCOM.EditText
    Private cboMetodoPagamento As SAPbouiCOM.ComboBox
    Private chkAddebitoCumulativo As SAPbouiCOM.CheckBox
    Private cboBancaInterna As SAPbouiCOM.ComboBox
    Private cboCausale As SAPbouiCOM.ComboBox
    Private txtCausaleDescrittiva As SAPbouiCOM.EditText
    Private optRgpNessuno As SAPbouiCOM.OptionBtn
    Private optRgpDocumento As SAPbouiCOM.OptionBtn
    Private optRgpFornitore As SAPbouiCOM.OptionBtn

#End Region

#Region "Events"

    Friend Event FileSepaGenerato As FileSepaGeneratoEventHandler

#End Region

#Region "Variables"

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    Private _OwnerUID As String = ""

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The order matters: SetForm assigns the control fields that SetData, CaricaCombo and
    ''' CaricaParametri use. The form stays frozen while it is built so the user sees no partial
    ''' redraws.
    ''' </summary>
    Public Sub New(rate As IList(Of BO.DtoPagamentoMassivoUscita))

        _Rate = rate

        Try
            CreateForm()

            Form.Freeze(True)

            FormUniqueID = Form.UniqueID

            SetForm()

            SetData()

            CaricaCombo()

            CaricaParametri()

            Form.Freeze(False)

            AddOn.StatusBarMsg("")
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            ' A COMException with ErrorCode -10 is still logged but shows no message box; every
            ' other failure is reported to the user.
            If Not (TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso
                    DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10) Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()))
            End If
            ' The half-built form is discarded so Show finds Nothing and displays nothing.
            If Form IsNot Nothing Then
                ' Cleanup runs in its own Try so a failure while closing is only logged and cannot
                ' hide the original exception.
                Try
                    RemoveHandlers()
                    RemoveFilters()
                    Form.Freeze(False)
                    Form.Close()
                Catch closeEx As Exception
                    Common.Servizi.ServiziLog.LogException(closeEx)
                End Try
                Form = Nothing
            End If
        End Try

    End Sub

    Private Sub CreateForm()

        ' The form type is set to FORM_TYPE so that the event filter registered in SetEventFilters
        ' covers this form. The unique ID from AddOn.GenerateFormUID lets several instances
        ' coexist.
        Dim formCreationParams As SAPbouiCOM.FormCreationParams =
            sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        formCreationParams.FormType = FORM_TYPE
        formCreationParams.XmlData =
            Common.UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.PagamentiMassiviUscitaFileSepa)
        formCreationParams.UniqueID = AddOn.GenerateFormUID

        Form = sboApp.Forms.AddEx(formCreationParams)

    End Sub

    ''' <summary>
    ''' The form is centred before it becomes visible, so it does not appear at one position and
    ''' then jump.
    ''' </summary>
    Public Sub Show()

        If Form IsNot Nothing Then
            Common.UI.UiUtils.CentraForm(Form)
            Form.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Once an owner UID is set, SBO_Application_ItemEvent keeps bringing this form to the front
    ''' whenever the owner form receives an event.
    ''' </summary>
    Public Sub SetOwner(ownerUID As String)

        _OwnerUID = ownerUID

    End Sub

#End Region

#Region "Form Settings"

    Private Sub SetForm()

        SetUDSAndBind()

        SetControls()

        SetEventFilters()

        AddHandlers()

        SetPickers()

        ' Turns off the form's Settings so the user cannot rearrange this dialog's layout.
        Form.Settings.Enabled = False

    End Sub

    Private Sub SetPickers()

    End Sub

#End Region

#Region "Set Controls"

    Private Sub SetControls()

        txtDataEsecuzione = Form.Items.Item(UID_txtDataEsecuzione).Specific
        cboMetodoPagamento = Form.Items.Item(UID_cboMetodoPagamento).Specific
        chkAddebitoCumulativo = Form.Items.Item(UID_chkAddebitoCumulativo).Specific
        cboBancaInterna = Form.Items.Item(UID_cboBancaInterna).Specific
        cboCausale = Form.Items.Item(UID_cboCausale).Specific
        txtCausaleDescrittiva = Form.Items.Item(UID_txtCausaleDescrittiva).Specific
        optRgpNessuno = Form.Items.Item(UID_optRgpNessuno).Specific
        optRgpDocumento = Form.Items.Item(UID_optRgpDocumento).Specific
        optRgpFornitore = Form.Items.Item(UID_optRgpFornitore).Specific

        ' Chaining GroupWith this way puts all three grouping options into one group, so selecting
        ' one clears the others.
        optRgpDocumento.GroupWith(UID_optRgpNessuno)
        optRgpFornitore.GroupWith(UID_optRgpDocumento)

    End Sub

#End Region

#Region "Add User Datasources And Bind Controls"

    Private Sub SetUDSAndBind()

        ' Datasource lengths match the stored values: 3 for the payment-method codes, 4 for the
        ' purpose codes, 1 for the checkbox and the option buttons, and 10 for the bank's
        ' AbsoluteEntry.
        AddOn.AddUDSAndBind(Form, UID_txtDataEsecuzione, "UDS_1", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_cboMetodoPagamento, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 3)
        AddOn.AddUDSAndBind(Form, UID_chkAddebitoCumulativo, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Form, UID_cboBancaInterna, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)
        AddOn.AddUDSAndBind(Form, UID_cboCausale, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 4)
        AddOn.AddUDSAndBind(Form, UID_txtCausaleDescrittiva, "UDS_9", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 140)
        AddOn.AddUDSAndBind(Form, UID_optRgpNessuno, "UDS_10", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Form, UID_optRgpDocumento, "UDS_11", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Form, UID_optRgpFornitore, "UDS_12", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

    End Sub

#End Region

#Region "Event Filters"

    Private Sub SetEventFilters()

        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)

    End Sub

    Private Sub RemoveFilters()

        AddOn.RemoveEventFilters(FORM_TYPE)

    End Sub

#End Region

#Region "Search"

    Private Sub SetData()

        ' Defaults the execution date to today; ControllaDati rejects it only if the user clears
        ' it.
        txtDataEsecuzione.String = AddOn.DateToString(Date.Today)

    End Sub

    Private Sub CaricaCombo()

        CaricaComboMetodoPagamento()

        CaricaComboBancaInterna()

        CaricaComboCausale()

    End Sub

    Private Sub CaricaComboMetodoPagamento()

        With cboMetodoPagamento.ValidValues
            ' Each value is a three-character code, which fits the 3-character UDS_2 datasource.
            ' The selected code goes to the file generator unchanged.
            .Add("TRF", "Bonifico SEPA")
            .Add("CHK", "Disposizioni di pagamento Italia")
            .Add("TRA", "Bonifico urgente")
        End With

    End Sub

    Private Sub CaricaComboBancaInterna()

        Dim oBanks As SAPbobsCOM.Banks =
            Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oBanks)

        ' oBanks is reused as a cursor: GetByKey loads the bank of the current house bank account
        ' so that its BankName can be read below.
        Dim hbas As SAPbobsCOM.HouseBankAccounts =
            Common.Servizi.ServiziHouseBankAccounts.GetAll

        Dim tempHBAs As New List(Of (AbsoluteEntry As String, DisplayName As String))
        Dim display As String
        ' The loop walks the browser record by record and calls MoveNext after each one. Accounts
        ' with a blank GL account or IBAN, or whose bank key is not found, are left out of the
        ' combo.
        For i = 1 To hbas.Browser.RecordCount
            If Not String.IsNullOrWhiteSpace(hbas.GLAccount) AndAlso
                    Not String.IsNullOrWhiteSpace(hbas.IBAN) AndAlso
                    oBanks.GetByKey(hbas.BankKey) Then
                Dim str As String = String.Format(" [{0}]", hbas.IBAN)
                Dim strBankName As String = oBanks.BankName
                ' Caps the displayed text at 155 characters. For example, a 27-character IBAN
                ' gives a suffix " [IBAN]" of 30 characters, so the bank name is cut to at most
                ' 125. Math.Min keeps Substring in range when the name is shorter.
                Dim n As Integer = 155 - str.Length
                n = Math.Min(strBankName.Length, n)
                strBankName = strBankName.Substring(0, n)
                display = strBankName & str
                tempHBAs.Add((hbas.AbsoluteEntry, display))
            End If
            hbas.Browser.MoveNext()
        Next

        With cboBancaInterna.ValidValues
            ' Entries are sorted by their display text. The stored value is the account's
            ' AbsoluteEntry, which GeneraFileSepa later converts with CInt.
            For Each item In tempHBAs.OrderBy(Function(b) b.DisplayName)
                .Add(item.AbsoluteEntry, item.DisplayName)
            Next
        End With

    End Sub

    Private Sub CaricaComboCausale()

        ' Four-character codes that fit the 4-character UDS_6 datasource; the selected code is
        ' passed unchanged to the file generator.
        With cboCausale.ValidValues
            .Add("BONU", "Bonus Payment")
            .Add("CASH", "Cash Management Transfer")
            .Add("CBLK", "Card Bulk Clearing")
            .Add("CCRD", "Credit Card Payment")
            .Add("CORT", "Trade Settlement Payment")
            .Add("DCRD", "Debit Card Payment")
            .Add("DIVI", "Dividend")
            .Add("DVPM", "Deliver Against Payment")
            .Add("EPAY", "Epayment")
            .Add("FCOL", "Fee Collection")
            .Add("GOVT", "Government Payment")
            .Add("HEDG", "Hedging")
            .Add("ICCP", "Irrevocable Credit Card Payment")
            .Add("IDCP", "Irrevocable Debit Card Payment")
            .Add("INTC", "Intra Company Payment")
            .Add("INTE", "Interest")
            .Add("LOAN", "Loan")
            .Add("MP2B", "Commercial")
            .Add("MP2P", "Consumer")
            .Add("OTHR", "Other Payment")
            .Add("PENS", "Pension Payment")
            .Add("RVPM", "Receive Against Payment")
            .Add("SALA", "Salary Payment")
            .Add("SECU", "Securities")
            .Add("SSBE", "Social Security Benefit")
            .Add("SUPP", "Supplier Payment")
            .Add("TAXS", "Tax Payment")
            .Add("TRAD", "Trade")
            .Add("TREA", "Treasury Payment")
            .Add("VATX", "ValueAdded Tax Payment")
            .Add("WHLD", "WithHolding")
        End With

    End Sub

#End Region

#Region "Handlers"

    Private Sub SBO_Application_ItemEvent(FormUID As String,
                                              ByRef pVal As SAPbouiCOM.ItemEvent,
                                              ByRef BubbleEvent As Boolean)

        ' This check runs before the FormUID filter below. Events on the owner form are cancelled
        ' and focus returns here, so the owner cannot be used while this dialog is open.
        If _OwnerUID <> "" AndAlso pVal.FormUID = _OwnerUID Then

            Form.Select()
            BubbleEvent = False

        End If

        ' From here on only events of this form are handled, and only after SAP has processed
        ' them.
        If pVal.FormUID <> FormUniqueID OrElse
           pVal.BeforeAction Then Exit Sub

        Select Case pVal.EventType

            Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                Select Case pVal.ItemUID

                    Case UID_cmdOk
                        Manage_cmdOK_Click()

                End Select

            Case SAPbouiCOM.BoEventTypes.et_FORM_CLOSE
                ' Persists the grouping choice however the form is closed, including the Me.Close
                ' call after a successful generation.
                SalvaParametri()

            ' Filters and handlers are released only on unload, so the close event above is still
            ' received.
            Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD

                RemoveFilters()

                RemoveHandlers()

        End Select

    End Sub

    Private Sub Manage_cmdOK_Click()

        If Not ControllaDati() Then Exit Sub

        ' MessageBox returns the 1-based index of the pressed button, so 1 means the first button,
        ' "Si". Any other answer stops without generating anything.
        If sboApp.MessageBox("Si conferma l'operazione?", 2, "Si", "No") <> 1 Then Exit Sub

        Dim ok As Boolean

        Dim filePath As String = ""

        Try
            Form.Freeze(True)

            AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            ' ok becomes True only if generation returns without throwing. filePath is what the
            ' follow-up prompt shows and what Explorer selects.
            filePath = GeneraFileSepa()

            AddOn.StatusBarMsg("Operazione completata.",
                             SAPbouiCOM.BoMessageTime.bmt_Short,
                             SAPbouiCOM.BoStatusBarMessageType.smt_Success)

            ok = True

        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.",
                              SAPbouiCOM.BoMessageTime.bmt_Short,
                              SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            ' The form is unfrozen in Finally so that it is not left frozen after a failure.
            Form.Freeze(False)
        End Try

        If ok Then

            If sboApp.MessageBox(String.Format("Generato file: {0}{1}Aprire la cartella ?", filePath, vbNewLine),
                                 1, "Si", "No") = 1 Then
                ' The /select switch opens Explorer on the containing folder with the generated
                ' file highlighted.
                System.Diagnostics.Process.Start("explorer.exe", $"/select, ""{filePath}""")
            End If

            Me.Close()

            ' The listeners receive the same payment list that was passed to the constructor, once
            ' the file has been written and the form closed.
            RaiseEvent FileSepaGenerato(Me,
                                        _Rate)

        End If

    End Sub

    ''' <summary>
    ''' Checks stop at the first missing field, report it on the status bar and put the cursor on
    ''' that control. The descriptive purpose text and the cumulative-debit checkbox are optional.
    ''' </summary>
    Private Function ControllaDati() As Boolean

        If txtDataEsecuzione.String = "" Then
            AddOn.StatusBarMsg("Indicare la data di esecuzione.",
                               SAPbouiCOM.BoMessageTime.bmt_Short,
                               SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataEsecuzione.Active = True
            Return False

        ElseIf cboMetodoPagamento.Selected Is Nothing OrElse cboMetodoPagamento.Selected.Value = "" Then
            AddOn.StatusBarMsg("Indicare il metodo di pagamento.",
                               SAPbouiCOM.BoMessageTime.bmt_Short,
                               SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            cboMetodoPagamento.Active = True

            Return False

        ElseIf cboBancaInterna.Selected Is Nothing OrElse cboBancaInterna.Selected.Value = "" Then

            AddOn.StatusBarMsg("Indicare la banca interna.",
                               SAPbouiCOM.BoMessageTime.bmt_Short,
                               SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            cboBancaInterna.Active = True

            Return False

        ElseIf cboCausale.Selected Is Nothing OrElse cboCausale.Selected.Value = "" Then
            AddOn.StatusBarMsg("Indicare la causale.",
                               SAPbouiCOM.BoMessageTime.bmt_Short,
                               SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            cboCausale.Active = True

            Return False

        End If

        Return True

    End Function

    Private Function GeneraFileSepa() As String

        Dim dtExe As Date = AddOn.StringToDate(txtDataEsecuzione.String)

        Dim raggruppamento As BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA =
            GetRaggruppamentoDaOptionsBtn()

        ' The bank combo value is the house bank AbsoluteEntry stored by CaricaComboBancaInterna,
        ' hence the CInt.
        Return ServiziPagamentoMassivoUscita.FileSEPA.CreaFilePaymentRequest(
            dtExe,
            cboMetodoPagamento.Value,
            chkAddebitoCumulativo.Checked,
            CInt(cboBancaInterna.Value),
            cboCausale.Value,
            txtCausaleDescrittiva.Value,
            _Rate,
            raggruppamento)

    End Function

    Private Function GetRaggruppamentoDaOptionsBtn() As BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA

        ' Select Case True returns the first selected option. If none is selected, the choice
        ' falls back to Nessuno.
        Select Case True

            Case optRgpNessuno.Selected
                Return BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.Nessuno

            Case optRgpDocumento.Selected
                Return BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.Documento

            Case optRgpFornitore.Selected
                Return BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.Fornitore

            Case Else
                Return BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.Nessuno

        End Select

    End Function

    Private Sub CaricaParametri()

        ' Restores the last saved grouping. A stored value outside the three cases leaves every
        ' option unselected, which GetRaggruppamentoDaOptionsBtn reads as Nessuno.
        Select Case RingParams.PagamentiMassiviUscita.RaggruppamentoFileSEPA

            Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.Nessuno
                optRgpNessuno.Selected = True

            Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.Documento
                optRgpDocumento.Selected = True

            Case BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA.Fornitore
                optRgpFornitore.Selected = True

        End Select

    End Sub

    Private Sub SalvaParametri()

        Dim raggruppamento As BO.Parametri.ParametriPagamentiMassiviUscita.EnRaggruppamentoFileSEPA =
            GetRaggruppamentoDaOptionsBtn()

        ' Parameters are written only when the choice has changed, so closing the form without
        ' touching the options does not save anything.
        If RingParams.PagamentiMassiviUscita.RaggruppamentoFileSEPA <> raggruppamento Then
            RingParams.PagamentiMassiviUscita.RaggruppamentoFileSEPA = raggruppamento
            ServiziParametri.Salva()
        End If

    End Sub

#End Region

#Region "Close"

    Public Sub Close()

        Form.Close()

    End Sub

#End Region

End Class
