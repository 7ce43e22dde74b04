' Shows a form where the user loads open installments of sales invoices (customer mode) or
' purchase documents (supplier mode), picks them in a grid, sets payment and discount amounts, and
' posts the payments in a single company transaction. The constructor builds the form from an XML
' resource, binds each control to a user data source and registers the event filter.
' SBO_Application_ItemEvent then routes every event of this form instance to the methods below.
' _ListaRate holds the DTOs behind the grid rows, while the grid DataTable holds the editable
' amounts; GetDtoByRowIndex joins the two through the IdDto column. Posting runs ControllaDati,
' then DomandaWarningContanti, then CreateSaveList and Salva inside the transaction.
Imports System.Runtime.InteropServices
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Context
Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Common.XmlStructure
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL
Imports VELLANIA.Ring.Entities
Imports VELLANIA.Ring.Servizi
Imports SAPbobsCOM
Imports SAPbouiCOM

Partial Public Class frmPagamentiMassiviEntrata

    ''' <summary>
    ''' Used as the form type at creation, as the key of the event filter and in the constructor's
    ''' error message.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_PAGAMENTI_MASSIVI_ENTRATA

#Region " Costanti "

#Region " Campi "

    ' campi parametri di ricerca
    Private Const UID_txtDataScadenzaDa As String = "txtDatScDa"
    ''' <summary>
    ''' These UIDs must match the item UIDs in the PagamentiMassiviEntrata XML resource, because
    ''' SetControls and SetUDSAndBind look items up by them; a mismatch throws during construction
    ''' and lands in the constructor's Catch.
    ''' </summary>
    Private Const UID_txtDataScadenzaA As String = "txtDatScA"
    Private Const UID_txtCodBp As String = "txtCodBp"
    Private Const UID_txtRagSoc As String = "txtRagSoc"

    ' griglia pagamenti
    Private Const UID_grdPagamenti As String = "grdPagamen"

    ' Combo modalità di pagamento e condizioni di pagamento
    Private Const UID_cboModalitaPagamento As String = "cboPagamen"
    ''' <summary>
    ''' The value of this combo is a payment terms group number, which MakeQuery converts with CInt
    ''' into IdCondizionePagamento.
    ''' </summary>
    Private Const UID_cboCondizionePagamento As String = "cboCondPag"

    ' Riepilogo rate
    Private Const UID_txtNumeroRate As String = "txtNumRate"
    ''' <summary>
    ''' Shows the sum of ResiduoRata over every loaded installment, written by CalcolaMostraTotali.
    ''' </summary>
    Private Const UID_txtImportoRate As String = "txtImpRate"
    ''' <summary>
    ''' Shows the sum of the TotPag column over all grid rows. ControllaDati rejects posting when
    ''' this is 0, and DomandaWarningContanti compares it with the cash received.
    ''' </summary>
    Private Const UID_txtImportoRateSelezionate As String = "txtImpRaSe"

    ' Dati bonifico
    Private Const UID_txtDataBonifico As String = "txtDataBon"
    ''' <summary>
    ''' Passed unchanged to the posting service as the payment reference; its user data source caps
    ''' it at 27 characters.
    ''' </summary>
    Private Const UID_txtRiferimento As String = "txtRiferim"
    ''' <summary>
    ''' Holds the numbering series for the incoming payment. CaricaComboSerie refills it whenever
    ''' the transfer date changes, and Salva converts its value with CInt.
    ''' </summary>
    Private Const UID_cboSerie As String = "cboSerie"
    ''' <summary>
    ''' Expects text of the form "objType-docEntry", read by ParseBarcode when the user presses
    ''' Enter in the field.
    ''' </summary>
    Private Const UID_txtBarcode As String = "txtBarcode"
    ''' <summary>
    ''' Compared with the selected total before posting, and reset to "0" after a successful commit.
    ''' </summary>
    Private Const UID_txtContantiRicevuti As String = "txtContRic"

    ''' <summary>
    ''' The label shows the name of the account picked in the default bank account field, and is
    ''' cleared when that field is emptied.
    ''' </summary>
    Private Const UID_lblContoBancaDefault As String = "lblContoBD"
    ''' <summary>
    ''' Holds the fallback ledger account, used for any selected row whose ContoBanca column is
    ''' blank; ControllaDati fails only when both are blank.
    ''' </summary>
    Private Const UID_txtContoBancaDefault As String = "txtContoBD"

    ''' <summary>
    ''' These items have numeric UIDs in the form XML, so they are referenced by those numbers as
    ''' they stand.
    ''' </summary>
    Private Const UID_lblFiliale As String = "41"
    Private Const UID_cboFiliale As String = "42"
    ''' <summary>
    ''' The two option buttons are grouped in SetControls and bound to the same data source UDS_19,
    ''' which makes customer and supplier mode mutually exclusive.
    ''' </summary>
    Private Const UID_optTipoPagCliente As String = "53"
    Private Const UID_optTipoPagFornitore As String = "52"

    ''' <summary>
    ''' The choose-from-list with this UID must be defined in the form XML; SetCflContoBancaDefault
    ''' restricts it to postable finance accounts.
    ''' </summary>
    Private Const UID_CflContoBancaDefault As String = "CFL_CBD"

#End Region

#Region " Bottoni "

    ''' <summary>
    ''' Presses on these buttons are handled after the action, in the ITEM_PRESSED branch of
    ''' SBO_Application_ItemEvent.
    ''' </summary>
    Private Const UID_cmdCaricaDocumenti As String = "cmdCarDoc"
    Private Const UID_cmdRegistraPagamento As String = "cmdRegPaga"
    Private Const UID_cmdSelezionaTutto As String = "cmdSelTutt"
    Private Const UID_cmdDeselezionaTutto As String = "cmdDeselTu"
    Private Const UID_cmdRicercaDocumenti As String = "cmdRicDoc"

#End Region

#Region " Colonne griglia "

    ''' <summary>
    ''' Each column UID is also the column name in the grid DataTable; CaricaGriglia writes cells by
    ''' these names, so they must match the columns declared in the form XML.
    ''' </summary>
    Private Const UID_ColRowsHeader As String = "RowsHeader"
    ''' <summary>
    ''' Holds "Y" or "N". Several checks compare it as a string, so any other value counts as not
    ''' selected.
    ''' </summary>
    Private Const UID_ColSel As String = "Sel"
    Private Const UID_ColDocNum As String = "DocNum"
    Private Const UID_ColDataDoc As String = "DataDoc"
    Private Const UID_ColTotDoc As String = "TotFat"
    Private Const UID_ColResDoc As String = "ResFat"
    ''' <summary>
    ''' TotPag is the amount to pay on the installment. It is 0 on load, is set to the residual when
    ''' the row is ticked, and cannot be typed into while Sel is "N".
    ''' </summary>
    Private Const UID_ColTotPag As String = "TotPag"
    ''' <summary>
    ''' Also used as the alias of the business partner choose-from-list and of the CardCode search
    ''' condition, so it doubles as a database field name.
    ''' </summary>
    Private Const UID_ColCardCode As String = "CardCode"
    Private Const UID_ColCardName As String = "CardName"
    ''' <summary>
    ''' A linked-button column. Its LinkedObjectType is replaced at each link press with the object
    ''' type of the row's DTO.
    ''' </summary>
    Private Const UID_ColDocEntry As String = "DocEntry"
    Private Const UID_ColNumRata As String = "NumRata"
    Private Const UID_ColImportoRata As String = "ImpRata"
    ''' <summary>
    ''' ResRata is the upper bound checked for both the payment amount and the discount, on validate
    ''' and again in ControllaDati.
    ''' </summary>
    Private Const UID_ColResiduoRata As String = "ResRata"
    Private Const UID_ColRataStringa As String = "RataStr"
    Private Const UID_ColScadenzaRata As String = "ScadRata"
    Private Const UID_ColModalitaPagamento As String = "ModPag"
    Private Const UID_ColCondizionePagamento As String = "CondPag"
    Private Const UID_ColPagamentoBloccato As String = "PagBlo"
    Private Const UID_ColDivisa As String = "Divisa"
    Private Const UID_ColDistinta As String = "Distinta"
    Private Const UID_ColIdRataDistinta As String = "IdRataD"
    ''' <summary>
    ''' Refreshed by AggiornaModalitaPagamentoGriglia whenever the row's payment method combo
    ''' changes.
    ''' </summary>
    Private Const UID_ColCodiceContoBanca As String = "ContoBanca"
    ''' <summary>
    ''' Filled by CalcolaImpostaImportoSconto after every TotPag edit and zeroed when the row is
    ''' unticked.
    ''' </summary>
    Private Const UID_ColImportoSconto As String = "ImpSconto"
    ''' <summary>
    ''' A combo column whose values are loaded in CaricaComboFiliali and shown by description; it is
    ''' read-only and visible only when multiple branches are active.
    ''' </summary>
    Private Const UID_ColFiliale As String = "IdFili"
    Private Const UID_ColCodiceProgetto As String = "PrjCode"
    Private Const UID_ColCodiceRegolaDistribuzione1 As String = "OcrCode1"
    Private Const UID_ColCodiceRegolaDistribuzione2 As String = "OcrCode2"
    Private Const UID_ColCodiceRegolaDistribuzione3 As String = "OcrCode3"
    Private Const UID_ColCodiceRegolaDistribuzione4 As String = "OcrCode4"
    Private Const UID_ColCodiceRegolaDistribuzione5 As String = "OcrCode5"
    ''' <summary>
    ''' IdDto is the key GetDtoByRowIndex uses to find a row's DTO in _ListaRate, so the match does
    ''' not depend on row position.
    ''' </summary>
    Private Const UID_ColIdDto As String = "IdDto"
    Private Const UID_ColTipoDoc As String = "TipoDoc"

#End Region

    ' campi aggiunti UDS con mapping a campi di testata pagamento
    Private Const UID_chkCreaUnPagamentoPerOgniRata As String = "51"

    Private Const ITEM_TUTTI As String = "<Tutto>"

#End Region

#Region " Variabili a livello di modulo "

    ' elementi form di interfaccia utente
    Private txtDataScadenzaDa As SAPbouiCOM.EditText
    Private txtDataScadenzaA As SAPbouiCOM.EditText
    Private txtCodBP As SAPbouiCOM.EditText
    Private txtRagSoc As SAPbouiCOM.EditText
    Private cboModalitaPagamento As SAPbouiCOM.ComboBox
    Private cboCondizionePagamento As SAPbouiCOM.ComboBox
    Private grdPagamenti As SAPbouiCOM.Grid
    Private txtNumeroRate As SAPbouiCOM.EditText
    Private txtImportoRate As SAPbouiCOM.EditText
    Private txtImportoRateSelezionate As SAPbouiCOM.EditText
    Private txtDataBonifico As SAPbouiCOM.EditText
    Private txtRiferimento As SAPbouiCOM.EditText
    Private cboSerie As SAPbouiCOM.ComboBox
    Private txtBarcode As SAPbouiCOM.EditText
    Private txtContantiRicevuti As SAPbouiCOM.EditText
    Private lblContoBancaDefault As SAPbouiCOM.StaticText
    Private txtContoBancaDefault As SAPbouiCOM.EditText
    Private lblFiliale As SAPbouiCOM.StaticText
    Private cboFiliale As SAPbouiCOM.ComboBox
    Private ColFiliale As SAPbouiCOM.ComboBoxColumn
    Private ColDocEntry As SAPbouiCOM.EditTextColumn
    Private optTipoPagCliente As SAPbouiCOM.OptionBtn
    Private optTipoPagFornitore As SAPbouiCOM.OptionBtn
    Private chkCreaUnPagamentoPerOgniRata As SAPbouiCOM.CheckBox

    ' oggetto form
    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Compared with pVal.FormUID so this instance ignores events of other forms, including other
    ''' open instances of the same form type.
    ''' </summary>
    Private FormUniqueID As String

    ' modello dati: griglia documenti
    Private _ListaRate As IList(Of DtoPagamentoMassivoEntrata)

#End Region

#Region " Costruttore "

    ''' <summary>
    ''' The form is frozen while SetForm configures it, so the many control and combo changes do not
    ''' repaint one by one; FormUniqueID must be captured before SetForm adds the handlers that
    ''' compare against it.
    ''' </summary>
    Public Sub New()

        Try

            Me.CreateForm()
            Me.Form.Freeze(True)
            Me.FormUniqueID = Me.Form.UniqueID
            Me.SetForm()
            Me.Form.Freeze(False)

        Catch ex As Exception

            LogException(ex)

            ' COM errors whose ErrorCode is -10 are only logged; every other failure is also shown
            ' to the user with the full exception text.
            If Not (TypeOf ex Is COMException AndAlso DirectCast(ex, COMException).ErrorCode = -10) Then
                sboApp.MessageBox(
                    $"Errore durante il caricamento della form {FORM_TYPE}: {ex.ToString()}")
            End If

        End Try

    End Sub

#End Region

#Region "Creazione e impostazione form"

    ' crea istanza del form
    Private Sub CreateForm()

        ' The XML resource goes through EnableAdaptFontSizeInFormXmlData before use. The form is
        ' created with the UID from GenerateFormUID, and that UID is what FormUniqueID later
        ' stores.
        Dim oFormCreationParams As SAPbouiCOM.FormCreationParams
        oFormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        oFormCreationParams.FormType = FORM_TYPE
        oFormCreationParams.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.PagamentiMassiviEntrata)
        oFormCreationParams.UniqueID = GenerateFormUID()
        ' Every other method reaches the UI through this Form reference, so it must be set before
        ' SetForm runs.
        Me.Form = sboApp.Forms.AddEx(oFormCreationParams)

    End Sub

    ' mostra la form
    Public Sub Show()

        ' Does nothing when creation failed and Form is still Nothing; otherwise centres the form
        ' and then makes it visible.
        If Me.Form IsNot Nothing Then
            UiUtils.CentraForm(Me.Form)
            Me.Form.Visible = True
        End If

    End Sub

    ' imposta form
    Private Sub SetForm()

        ' Order matters here: controls must be fetched before binding, because SetUDSAndBind uses
        ' optTipoPagFornitore, and bindings must exist before CaricaParametri writes a data source
        ' value.
        Me.SetControls()
        Me.SetUDSAndBind()
        Me.SetEventFilters()
        Me.AddHandlers()
        Me.SetPickers()
        SetCfls()

        ' False because the constructor has already frozen the form. No option is selected yet, so
        ' the Else branch loads the incoming payment methods, which fits the customer mode set
        ' just below.
        Me.CaricaComboModalitaPagamento(False)
        Me.CaricaCombocondizioniPagamento()
        ' The series list is first filtered for today and reloaded whenever the transfer date is
        ' validated.
        Me.CaricaComboSerie(Date.Today)
        Me.CaricaComboFiliali()

        Me.CaricaParametri()

        ' disabilita menu gestione form e window
        Me.Form.EnableMenu("1282", False)
        Me.Form.EnableMenu("1281", False)

        ' disabilita impostazioni
        Me.Form.Settings.Enabled = False

        ' attiva/disattiva controlli filiali
        If Not Servizi.Context.B1Params.FilialiMultipleAttive Then
            Me.lblFiliale.Item.Visible = False
            Me.cboFiliale.Item.Visible = False
        End If

        ' rimuove riga di intestazione griglia
        Me.grdPagamenti.RowHeaders.Width = 0

        ' Customer mode is the default, which matches the incoming payment methods loaded above
        ' and leaves barcode and document search available.
        Me.optTipoPagCliente.Selected = True

        ' Runs last because it needs ColFiliale, which SetControls fetched.
        Me.SetGrid()

    End Sub

#Region " Choose From List "

    ''' <summary>
    ''' Both choose-from-lists must be defined in the form XML. The aliases set which field of the
    ''' chosen record fills the text box.
    ''' </summary>
    Private Sub SetPickers()

        Me.txtCodBP.ChooseFromListUID = "CFL_BP"
        Me.txtCodBP.ChooseFromListAlias = UID_ColCardCode

        Me.txtContoBancaDefault.ChooseFromListUID = UID_CflContoBancaDefault
        Me.txtContoBancaDefault.ChooseFromListAlias = "AcctCode"

    End Sub

#End Region

    ''' <summary>
    ''' Caches typed references to the form items and grid columns so the rest of the class does not
    ''' repeat the lookups.
    ''' </summary>
    Private Sub SetControls()

        Me.txtDataScadenzaDa = Me.Form.Items.Item(UID_txtDataScadenzaDa).Specific
        Me.txtDataScadenzaA = Me.Form.Items.Item(UID_txtDataScadenzaA).Specific
        Me.cboModalitaPagamento = Me.Form.Items.Item(UID_cboModalitaPagamento).Specific
        Me.cboCondizionePagamento = Me.Form.Items.Item(UID_cboCondizionePagamento).Specific
        Me.txtCodBP = Me.Form.Items.Item(UID_txtCodBp).Specific
        Me.txtRagSoc = Me.Form.Items.Item(UID_txtRagSoc).Specific
        Me.grdPagamenti = Me.Form.Items.Item(UID_grdPagamenti).Specific
        Me.txtNumeroRate = Me.Form.Items.Item(UID_txtNumeroRate).Specific
        Me.txtImportoRate = Me.Form.Items.Item(UID_txtImportoRate).Specific
        Me.txtImportoRateSelezionate = Me.Form.Items.Item(UID_txtImportoRateSelezionate).Specific
        Me.txtDataBonifico = Me.Form.Items.Item(UID_txtDataBonifico).Specific
        Me.txtRiferimento = Me.Form.Items.Item(UID_txtRiferimento).Specific
        Me.cboSerie = Me.Form.Items.Item(UID_cboSerie).Specific
        Me.txtBarcode = Me.Form.Items.Item(UID_txtBarcode).Specific
        Me.txtContantiRicevuti = Me.Form.Items.Item(UID_txtContantiRicevuti).Specific
        Me.lblContoBancaDefault = Me.Form.Items.Item(UID_lblContoBancaDefault).Specific
        Me.txtContoBancaDefault = Me.Form.Items.Item(UID_txtContoBancaDefault).Specific
        Me.lblFiliale = Me.Form.Items.Item(UID_lblFiliale).Specific
        Me.cboFiliale = Me.Form.Items.Item(UID_cboFiliale).Specific
        Me.ColFiliale = Me.grdPagamenti.Columns.Item(UID_ColFiliale)
        Me.optTipoPagCliente = Me.Form.Items.Item(UID_optTipoPagCliente).Specific
        Me.optTipoPagFornitore = Me.Form.Items.Item(UID_optTipoPagFornitore).Specific
        Me.chkCreaUnPagamentoPerOgniRata = Me.Form.Items.Item(UID_chkCreaUnPagamentoPerOgniRata).Specific

        ' Grouping makes the supplier option deselect the customer option and the reverse.
        Me.optTipoPagCliente.GroupWith(UID_optTipoPagFornitore)

        Me.ColDocEntry = Me.grdPagamenti.Columns.Item(UID_ColDocEntry)
        ' Default link target for the document column; the MATRIX_LINK_PRESSED handler overwrites
        ' it per row before navigation.
        Me.ColDocEntry.LinkedObjectType = "13"

    End Sub

    ''' <summary>
    ''' Each control is bound to its own user data source, and most reads then go through
    ''' GetUdsValue. The length argument caps input, so a business partner code here holds at most
    ''' 15 characters.
    ''' </summary>
    Private Sub SetUDSAndBind()

        AddUDSAndBind(Me.Form, UID_txtDataScadenzaDa, "UDS_1", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Me.Form, UID_txtDataScadenzaA, "UDS_2", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Me.Form, UID_cboModalitaPagamento, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Me.Form, UID_txtCodBp, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Me.Form, UID_txtRagSoc, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Me.Form, UID_txtNumeroRate, "UDS_7", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)
        AddUDSAndBind(Me.Form, UID_txtImportoRate, "UDS_8", SAPbouiCOM.BoDataType.dt_SUM)
        AddUDSAndBind(Me.Form, UID_txtImportoRateSelezionate, "UDS_9", SAPbouiCOM.BoDataType.dt_SUM)
        AddUDSAndBind(Me.Form, UID_txtDataBonifico, "UDS_10", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Me.Form, UID_txtRiferimento, "UDS_11", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 27)
        AddUDSAndBind(Me.Form, UID_cboSerie, "UDS_13", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)
        AddUDSAndBind(Me.Form, UID_txtBarcode, "UDS_14", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Me.Form, UID_txtContantiRicevuti, "UDS_15", SAPbouiCOM.BoDataType.dt_SUM)
        AddUDSAndBind(Me.Form, UID_cboCondizionePagamento, "UDS_16", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Me.Form, UID_txtContoBancaDefault, "UDS_17", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Me.Form, UID_cboFiliale, "UDS_18", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)
        AddUDSAndBind(Me.Form, UID_optTipoPagCliente, "UDS_19", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        ' The supplier option is bound to the UDS_19 data source that the previous call created,
        ' rather than to a new one, so both options write the same value.
        optTipoPagFornitore.DataBind.SetBound(True, "", "UDS_19")
        AddUDSAndBind(Me.Form, UID_chkCreaUnPagamentoPerOgniRata, "UDS_20", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

    End Sub

    Private Sub SetEventFilters()

        ' Every event type is let through for this form type; SBO_Application_ItemEvent narrows
        ' this further by FormUniqueID.
        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, Me.FORM_TYPE)

    End Sub

    Private Sub RemoveFilters()

        ' Called on FORM_UNLOAD together with RemoveHandlers, so a closed form stops receiving
        ' events.
        RemoveEventFilters(Me.FORM_TYPE)

    End Sub

#Region " Esecuzione choose from list "

    Private Sub SetCfls()

        ' Only the bank account list gets fixed conditions; the business partner list is
        ' conditioned later from the option handler.
        SetCflContoBancaDefault()

    End Sub

    ''' <summary>
    ''' Restricts the default bank account list to accounts where Postable = "Y" and Finanse = "Y".
    ''' The cr_AND set on the first condition is what joins it to the second.
    ''' </summary>
    Private Sub SetCflContoBancaDefault()

        Dim cfl As SAPbouiCOM.ChooseFromList
        Dim conditions As SAPbouiCOM.Conditions
        Dim condition As SAPbouiCOM.Condition

        cfl = Me.Form.ChooseFromLists.Item(UID_CflContoBancaDefault)
        conditions = cfl.GetConditions()

        condition = conditions.Add()
        condition.Alias = "Postable"
        condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        condition.CondVal = "Y"
        condition.Relationship = SAPbouiCOM.BoConditionRelationship.cr_AND

        condition = conditions.Add()
        condition.Alias = "Finanse"
        condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        condition.CondVal = "Y"

        cfl.SetConditions(conditions)

    End Sub

    ''' <summary>
    ''' The first call adds a CardType condition; later calls reuse condition 0, so switching mode
    ''' changes the value instead of stacking conditions. It runs only from the option-button
    ''' handler, so until an option is pressed the list has no card type condition.
    ''' </summary>
    Private Sub SetCflBPConditions()

        Dim cfl As SAPbouiCOM.ChooseFromList
        Dim conditions As SAPbouiCOM.Conditions
        Dim condition As SAPbouiCOM.Condition

        cfl = Me.Form.ChooseFromLists.Item(Me.txtCodBP.ChooseFromListUID)
        conditions = cfl.GetConditions()

        If conditions.Count = 0 Then
            condition = conditions.Add
            condition.Alias = "CardType"
            condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        Else
            condition = conditions.Item(0)
        End If

        ' "C" is used in customer mode and "S" in supplier mode; with neither selected, the
        ' condition keeps whatever value it had.
        If (Me.optTipoPagCliente.Selected) Then condition.CondVal = "C"
        If (Me.optTipoPagFornitore.Selected) Then condition.CondVal = "S"

        cfl.SetConditions(conditions)

    End Sub

#End Region

    Private Sub CaricaParametri()

        ' The boolean parameter is stored as "Y"/"N", matching the one-character data source bound
        ' to the checkbox.
        SetUdsValue(Me.Form, Me.chkCreaUnPagamentoPerOgniRata.Item.UniqueID, If(RingParams.PagamentiMassiviEntrata.CreaUnPagamentoPerOgniRata, "Y", "N"))

    End Sub

#End Region

#Region "Logica"

    ''' <summary>
    ''' Barcode entry and document search add sales invoices only, so both are enabled in customer
    ''' mode and disabled in supplier mode. Focus is moved to the from-date field first so that
    ''' neither item being disabled holds focus.
    ''' </summary>
    Private Sub AbilitaSelezioneDocumenti()

        Dim docEnabled As Boolean

        If Me.optTipoPagCliente.Selected Then
            docEnabled = True
        Else
            docEnabled = False
        End If

        With Me.Form.Items
            Me.Form.ActiveItem = Me.UID_txtDataScadenzaDa
            .Item(Me.UID_txtBarcode).Enabled = docEnabled
            .Item(Me.UID_cmdRicercaDocumenti).Enabled = docEnabled
        End With

    End Sub

    ''' <summary>
    ''' Builds the query from the current filters, asks the service for open installments of sales
    ''' invoices or purchase documents according to the selected option, then replaces the whole
    ''' grid and the totals. Errors are logged and rethrown for Manage_cmdCaricaDocumenti_Click to
    ''' report, and the Finally unfreezes the form on every path.
    ''' </summary>
    Private Sub SetData()

        Me.Form.Freeze(True)

        Try
            Dim dto As DtoPagamentoMassivoEntrataQuery

            dto = MakeQuery()

            Select Case True

                Case Me.optTipoPagCliente.Selected : Me._ListaRate = ServiziPagamentoMassivoEntrata.GetRateAperteFattureVendita(dto)

                Case Me.optTipoPagFornitore.Selected : Me._ListaRate = ServiziPagamentoMassivoEntrata.GetRateAperteDocumentiAcquisto(dto)

            End Select

            Me.CaricaGriglia(Me._ListaRate)
            Me.CalcolaMostraTotali(Me._ListaRate)

        Catch ex As Exception

            LogException(ex)
            Throw

        Finally

            Me.Form.Freeze(False)

        End Try

    End Sub

    ''' <summary>
    ''' Nullable filters stay unset when their data source is empty. Dates are parsed from the
    ''' control's displayed String, but emptiness is tested on the bound value. ModalitaPagamento
    ''' and CardCode are always assigned, possibly as "". For example, a branch value of "3" gives
    ''' IdFiliale 3, while "" leaves it without a value.
    ''' </summary>
    Private Function MakeQuery() As DtoPagamentoMassivoEntrataQuery

        Dim dto As New DtoPagamentoMassivoEntrataQuery

        If (GetUdsValue(Me.Form, UID_txtDataScadenzaDa) <> "") Then
            dto.DataScadenzaDa = Me.txtDataScadenzaDa.String.StringToDate()
        End If

        If (GetUdsValue(Me.Form, UID_txtDataScadenzaA) <> "") Then
            dto.DataScadenzaA = Me.txtDataScadenzaA.String.StringToDate()
        End If

        If (GetUdsValue(Me.Form, UID_cboCondizionePagamento) <> "") Then
            dto.IdCondizionePagamento = CInt(GetUdsValue(Me.Form, UID_cboCondizionePagamento))
        End If

        dto.ModalitaPagamento = GetUdsValue(Me.Form, UID_cboModalitaPagamento)

        dto.CardCode = GetUdsValue(Me.Form, UID_txtCodBp)

        If (GetUdsValue(Me.Form, UID_cboFiliale) <> "") Then
            dto.IdFiliale = CInt(GetUdsValue(Me.Form, UID_cboFiliale))
        End If

        Return dto

    End Function

#Region " Carica Dati "

    ' carica combo modalità di pagamento
    Private Sub CaricaComboModalitaPagamento(freezeForm As Boolean)

        ' The caller decides whether to freeze; the option-button handler passes True, while
        ' SetForm passes False because it is already inside a frozen block.
        If (freezeForm) Then Me.Form.Freeze(True)

        Try

            Dim ComboModalitaPagamentoColonna As ComboBoxColumn
            Dim allPagamentiPossibili As WizardPaymentMethods = Nothing

            ' Supplier mode lists outgoing payment methods; any other state lists incoming ones.
            If Me.optTipoPagFornitore.Selected Then
                allPagamentiPossibili = PaymentMethodsDM.GetAllUscita
            Else
                allPagamentiPossibili = PaymentMethodsDM.GetAllEntrata
            End If

            ComboModalitaPagamentoColonna = Me.grdPagamenti.Columns.Item(UID_ColModalitaPagamento)

            ' The header filter combo and the grid column combo are cleared and refilled together,
            ' so both always offer the same methods.
            ClearCombo(Me.cboModalitaPagamento)
            ClearComboColumn(ComboModalitaPagamentoColonna)

            If (allPagamentiPossibili IsNot Nothing) Then

                ' Only the header combo gets the blank entry, which stands for no filter on
                ' payment method; the grid column offers real methods only.
                Me.cboModalitaPagamento.ValidValues.Add("", "")

                ' Walks the browser RecordCount times, advancing with MoveNext, and keeps only
                ' methods whose means is bank transfer. With 5 methods of which 2 are transfers,
                ' the header combo ends up with the blank entry plus 2 items.
                For i As Integer = 1 To allPagamentiPossibili.Browser.RecordCount

                    If allPagamentiPossibili.PaymentMeans = BoPaymentMeansEnum.bopmBankTransfer Then
                        Me.cboModalitaPagamento.ValidValues.Add(allPagamentiPossibili.PaymentMethodCode, allPagamentiPossibili.Description)
                        ComboModalitaPagamentoColonna.ValidValues.Add(allPagamentiPossibili.PaymentMethodCode, allPagamentiPossibili.Description)
                    End If

                    allPagamentiPossibili.Browser.MoveNext()

                Next

            End If

        Finally

            If (freezeForm) Then Me.Form.Freeze(False)

        End Try

    End Sub

    ' carica combo condizioni di pagamento
    Private Sub CaricaCombocondizioniPagamento()

        ' Values are appended without clearing, so this runs only once, from SetForm. The key is
        ' the group number, which MakeQuery later converts with CInt.
        Dim allCondizioniPagamento As PaymentTermsTypes

        allCondizioniPagamento = PaymentTermsTypesDM.GetAll

        Me.cboCondizionePagamento.ValidValues.Add("", "")

        For i As Integer = 1 To allCondizioniPagamento.Browser.RecordCount

            Me.cboCondizionePagamento.ValidValues.Add(allCondizioniPagamento.GroupNumber, allCondizioniPagamento.PaymentTermsGroupName)

            allCondizioniPagamento.Browser.MoveNext()

        Next

    End Sub

    ' carica combo serie numerazione (solo del tipo pagamento attivo)
    Private Sub CaricaComboSerie(dataRiferimento As Date?)

        ' The combo is always cleared first. When the date is Nothing, for example an empty
        ' transfer date, it stays empty, and ControllaDati then blocks posting until a series is
        ' chosen.
        ClearCombo(Me.cboSerie)

        If dataRiferimento.HasValue Then

            Dim seriesValide As IList(Of Series)
            Dim defaultSeries As Integer

            ' A return value of -1 is treated below as no default series.
            defaultSeries = ServiziSeries.GetSerieDefault(ObjectType.PagamentiInEntrata)

            seriesValide = ServiziSeries.GetSeriesValide(ObjectType.PagamentiInEntrata, dataRiferimento.Value)

            Me.cboSerie.ValidValues.Add("", "")

            For Each serieTrovata As Series In seriesValide
                Me.cboSerie.ValidValues.Add(serieTrovata.Series.ToString, serieTrovata.Name)
            Next

            ' The bound value is reset before the search, so a series chosen for the previous date
            ' is not kept when it is not valid on the new one.
            Me.Form.DataSources.UserDataSources.Item(cboSerie.DataBind.Alias).Value = ""

            ' The default is selected only when it is among the series valid on the date. If the
            ' default is 7 and 7 is listed it becomes the value; otherwise the combo stays blank.
            If defaultSeries <> -1 Then
                For Each valoreValido As SAPbouiCOM.ValidValue In cboSerie.ValidValues
                    If valoreValido.Value = defaultSeries.ToString Then
                        Me.Form.DataSources.UserDataSources.Item(cboSerie.DataBind.Alias).Value = valoreValido.Value
                        Exit For
                    End If
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills the header branch filter and the grid branch column with the same branch IDs and
    ''' names, each preceded by a blank entry; nothing is loaded when multiple branches are off.
    ''' </summary>
    Private Sub CaricaComboFiliali()

        If Servizi.Context.B1Params.FilialiMultipleAttive Then

            Dim allBPL As BusinessPlaces

            Me.cboFiliale.ValidValues.Add("", "")
            Me.ColFiliale.ValidValues.Add("", "")

            allBPL = ServiziBranches.GetAll

            For i As Integer = 1 To allBPL.Browser.RecordCount

                Me.cboFiliale.ValidValues.Add(allBPL.BPLID, allBPL.BPLName)
                Me.ColFiliale.ValidValues.Add(allBPL.BPLID, allBPL.BPLName)

                allBPL.Browser.MoveNext()

            Next

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Count and residual total cover the whole list. The selected total is reset to "0" because
    ''' rows arrive unticked; callers that keep ticked rows, such as AggiungiRate, recompute it
    ''' right after.
    ''' </summary>
    Private Sub CalcolaMostraTotali(lista As IList(Of DtoPagamentoMassivoEntrata))

        Me.txtNumeroRate.Value = lista.Count.ToString
        Me.txtImportoRate.String = MoneyToString(lista.Select(Function(Rate) Rate.ResiduoRata).Sum(), BoMoneyPrecisionTypes.mpt_Sum)
        Me.txtImportoRateSelezionate.Value = "0"

    End Sub

    ' carica griglia dal datatable passato
    Private Sub CaricaGriglia(docs As IList(Of DtoPagamentoMassivoEntrata), Optional clear As Boolean = True)

        ' Builds an XML data table whose rows mirror the DTOs, with Sel "N", TotPag 0 and discount
        ' 0. With clear set to True, the serialized rows replace the grid's data; with False, they
        ' are appended to the current data XML, so existing rows keep their ticks and amounts.
        Dim dt As New B1DataTableStructure.DataTable
        Dim serializedString As String

        dt.Uid = Me.grdPagamenti.DataTable.UniqueID

        For Each dto As DtoPagamentoMassivoEntrata In docs

            Dim r As New B1DataTableStructure.Row

            r.AddCell(Me.UID_ColSel, "N")
            r.AddCell(Me.UID_ColCardCode, dto.CardCode)
            r.AddCell(Me.UID_ColCardName, dto.CardName)
            r.AddCell(Me.UID_ColDocNum, dto.NumDoc)
            r.AddCell(Me.UID_ColDataDoc, dto.DataDoc)
            r.AddCell(Me.UID_ColTotDoc, dto.TotDoc)
            r.AddCell(Me.UID_ColResDoc, dto.ResiduoDoc)
            r.AddCell(Me.UID_ColTotPag, 0) ' qta pagamento inizialmente 0
            r.AddCell(Me.UID_ColDocEntry, dto.DocEntry)
            r.AddCell(Me.UID_ColNumRata, dto.NumRata)
            r.AddCell(Me.UID_ColImportoRata, dto.ImportoRata)
            r.AddCell(Me.UID_ColResiduoRata, dto.ResiduoRata)
            r.AddCell(Me.UID_ColRataStringa, dto.RataStringa)
            r.AddCell(Me.UID_ColScadenzaRata, dto.ScadenzaRata)
            r.AddCell(Me.UID_ColModalitaPagamento, dto.ModalitaPagamento)
            r.AddCell(Me.UID_ColCondizionePagamento, dto.CondizionePagamento)
            r.AddCell(Me.UID_ColPagamentoBloccato, If(dto.PagamentoBloccato, "Y", "N"))
            r.AddCell(Me.UID_ColDivisa, dto.Divisa)
            r.AddCell(Me.UID_ColCodiceContoBanca, dto.CodiceContoBanca)
            r.AddCell(Me.UID_ColImportoSconto, 0) ' valore pari a 0 nella query
            ' The branch cell is written only when the DTO has a branch, leaving the cell to its
            ' default otherwise.
            If dto.IdFiliale.HasValue Then
                r.AddCell(Me.UID_ColFiliale, dto.IdFiliale.Value)
            End If
            r.AddCell(Me.UID_ColCodiceProgetto, dto.CodiceProgetto)
            r.AddCell(Me.UID_ColCodiceRegolaDistribuzione1, dto.CodiceRegolaDistribuzione1)
            r.AddCell(Me.UID_ColCodiceRegolaDistribuzione2, dto.CodiceRegolaDistribuzione2)
            r.AddCell(Me.UID_ColCodiceRegolaDistribuzione3, dto.CodiceRegolaDistribuzione3)
            r.AddCell(Me.UID_ColCodiceRegolaDistribuzione4, dto.CodiceRegolaDistribuzione4)
            r.AddCell(Me.UID_ColCodiceRegolaDistribuzione5, dto.CodiceRegolaDistribuzione5)
            r.AddCell(Me.UID_ColIdDto, dto.IdDto)
            ' TipoDoc shows the document type code derived from the DTO's object type, while
            ' TipoOggetto itself stays on the DTO for link navigation.
            r.AddCell(Me.UID_ColTipoDoc, Common.Servizi.ServiziDocumento.GetCodiceTipoDocumento(dto.TipoOggetto))

            dt.Rows.Add(r)

        Next

        If (clear) Then
            serializedString = dt.Serialize()
        Else
            Dim xml As String = Me.grdPagamenti.DataTable.SerializeAsXML(BoDataTableXmlSelect.dxs_DataOnly)
            serializedString = dt.SerializeAppendTo(xml)
        End If

        ' Loads data only, so column definitions and types come from the form XML and every cell
        ' name used above must already exist as a grid column.
        Me.grdPagamenti.DataTable.LoadSerializedXML(BoDataTableXmlSelect.dxs_DataOnly, serializedString)

    End Sub

    ''' <summary>
    ''' Receives item events from the whole application. Events of other forms are dropped at once;
    ''' before-action events can veto through BubbleEvent, and after-action events update the grid
    ''' and totals.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If pVal.FormUID <> Me.FormUniqueID Then Exit Sub

        If pVal.BeforeAction Then

            ' clic con shift sulla colonna di selezione non consentito
            If pVal.ItemUID = UID_grdPagamenti AndAlso
                pVal.Row > -1 AndAlso
                pVal.ColUID = UID_ColSel AndAlso
                pVal.Modifiers = BoModifiersEnum.mt_SHIFT Then

                BubbleEvent = False

                Exit Sub

            End If

            Select Case pVal.EventType

                Case BoEventTypes.et_KEY_DOWN

                    Select Case pVal.ItemUID

                        ' Keystrokes into TotPag or the discount of an unticked row are vetoed, so
                        ' those rows keep 0. CalcolaMostraImportoRateSelezionate depends on this
                        ' because it sums every row, ticked or not.
                        Case UID_grdPagamenti

                            ' impedita modifica colonne totale pagamento e sconto abbuono se riga non selezionata
                            If pVal.Row > -1 AndAlso
                                (pVal.ColUID = UID_ColTotPag Or pVal.ColUID = UID_ColImportoSconto) AndAlso
                                Me.grdPagamenti.DataTable.GetValue(Me.UID_ColSel, pVal.Row).ToString() = "N" Then

                                BubbleEvent = False

                                Exit Sub

                            End If

                        Case UID_txtBarcode

                            ' Character 13 is the carriage return; the key is swallowed and the
                            ' barcode is processed at once instead of moving focus.
                            If pVal.CharPressed = 13 Then
                                BubbleEvent = False
                                Me.AggiungiDocumentoByBarcode()
                                Exit Sub
                            End If

                    End Select

                Case BoEventTypes.et_VALIDATE

                    Select Case pVal.ItemUID

                        Case UID_grdPagamenti

                            ' Rejects leaving a TotPag cell greater than the residual, so the user
                            ' stays in the cell. With a residual of 100, typing 120 fails here,
                            ' while 100 passes.
                            If pVal.Row > -1 Then

                                Select Case pVal.ColUID

                                    Case UID_ColTotPag

                                        If CDbl(Me.grdPagamenti.DataTable.GetValue(UID_ColTotPag, pVal.Row)) > CDbl(Me.grdPagamenti.DataTable.GetValue(UID_ColResiduoRata, pVal.Row)) Then

                                            BubbleEvent = False

                                            StatusBarMsg(
                                                    "L'importo del pagamento non può superare il residuo della rata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)

                                            Exit Sub

                                        End If

                                    ' This checks the discount alone against the residual; the
                                    ' combined payment plus discount limit is checked only in
                                    ' ControllaDati.
                                    Case UID_ColImportoSconto

                                        If CDbl(Me.grdPagamenti.DataTable.GetValue(UID_ColImportoSconto, pVal.Row)) > CDbl(Me.grdPagamenti.DataTable.GetValue(UID_ColResiduoRata, pVal.Row)) Then

                                            BubbleEvent = False

                                            StatusBarMsg(
                                                    "L'importo dello sconto non può superare il residuo della rata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)

                                            Exit Sub

                                        End If

                                End Select

                            End If

                    End Select

                Case BoEventTypes.et_MATRIX_LINK_PRESSED

                    If pVal.ColUID = UID_ColDocEntry Then

                        ' Sets the link target from the row's DTO before the client opens the
                        ' document. The ?. yields Nothing when no DTO matches the row's IdDto.
                        Me.ColDocEntry.LinkedObjectType = GetDtoByRowIndex(pVal.Row)?.TipoOggetto

                    End If

            End Select

        Else

            Select Case pVal.EventType

                Case BoEventTypes.et_ITEM_PRESSED

                    Select Case pVal.ItemUID

                        Case UID_cmdCaricaDocumenti

                            Me.Manage_cmdCaricaDocumenti_Click()

                        Case UID_cmdRegistraPagamento

                            Me.Manage_cmdRegistraPagamento_Click()

                        Case UID_grdPagamenti

                            ' Runs after the action, so the cell already holds the new tick state;
                            ' its value tells SelColChecked whether the row was just ticked or
                            ' unticked.
                            If pVal.ColUID = UID_ColSel AndAlso pVal.Row > -1 Then

                                Me.SelColChecked(Me.grdPagamenti.DataTable.GetValue(UID_ColSel, pVal.Row).ToString = "Y", pVal.Row)

                            End If

                        Case UID_cmdSelezionaTutto

                            Me.SelezionaTutto(True)

                        Case UID_cmdDeselezionaTutto

                            Me.SelezionaTutto(False)

                        Case UID_cmdRicercaDocumenti

                            Me.MostraRicercaDocumenti()

                        Case UID_optTipoPagFornitore,
                            UID_optTipoPagCliente

                            ' Presses raised internally are skipped, so only a real user click
                            ' reloads the payment methods, switches the document controls and
                            ' empties the grid, whose rows belong to the other partner type.
                            If (Not pVal.InnerEvent) Then
                                Me.CaricaComboModalitaPagamento(True)
                                Me.AbilitaSelezioneDocumenti()
                                Me.SbiancaGriglia()
                            End If

                            ' Runs for inner events too, keeping the business partner list's card
                            ' type in line with the selected option.
                            SetCflBPConditions()

                    End Select

                Case BoEventTypes.et_KEY_DOWN

                    ' Character 32 is the space bar; toggling a tick box with it is handled like a
                    ' click.
                    If pVal.ItemUID = UID_grdPagamenti _
                             AndAlso pVal.ColUID = UID_ColSel _
                             AndAlso pVal.CharPressed = 32 _
                             AndAlso pVal.Row > -1 Then

                        Me.SelColChecked((Me.grdPagamenti.DataTable.GetValue(UID_ColSel, pVal.Row).ToString = "Y"), pVal.Row)

                    End If

                Case BoEventTypes.et_VALIDATE

                    Select Case pVal.ItemUID

                        Case UID_txtCodBp

                            ' Clearing the partner code also clears the name shown next to it,
                            ' since the name is filled only by the choose-from-list.
                            If Me.txtCodBP.Value.Trim = "" Then

                                SetUdsValue(Me.Form, Me.UID_txtRagSoc, "")

                            End If

                        Case UID_grdPagamenti

                            ' ItemChanged limits the work to real edits. The discount is
                            ' recalculated before the total so both reflect the new payment
                            ' amount.
                            If pVal.Row > -1 AndAlso pVal.ItemChanged Then

                                Select Case pVal.ColUID

                                    Case UID_ColTotPag

                                        Me.Form.Freeze(True)

                                        Try
                                            Me.CalcolaImpostaImportoSconto(pVal.Row)
                                            Me.CalcolaMostraImportoRateSelezionate()
                                        Finally
                                            Me.Form.Freeze(False)
                                        End Try

                                End Select

                            End If

                        Case UID_txtDataBonifico

                            If pVal.ItemChanged Then

                                ' StringToNullableDate gives Nothing for an empty field, and
                                ' CaricaComboSerie then leaves the series combo empty.
                                Me.CaricaComboSerie(Me.txtDataBonifico.String.StringToNullableDate)

                            End If

                        Case UID_txtContoBancaDefault

                            ' The account name label is filled only from the choose-from-list, so
                            ' it is cleared here when the code is removed by hand.
                            If Me.txtContoBancaDefault.Value.Trim = "" Then

                                Me.lblContoBancaDefault.Caption = ""

                            End If

                    End Select

                Case BoEventTypes.et_COMBO_SELECT

                    ' Only the payment method column reacts; its row's bank account is looked up
                    ' again for the new method.
                    Select Case pVal.ColUID

                        Case UID_ColModalitaPagamento

                            AggiornaModalitaPagamentoGriglia(pVal.Row)

                    End Select

                Case BoEventTypes.et_CHOOSE_FROM_LIST

                    Dim oCFLEvento As SAPbouiCOM.ChooseFromListEvent = pVal

                    ' Handled after the action only. SelectedObjects is Nothing when the list is
                    ' closed without a choice, and only the first chosen row, index 0, is used.
                    If Not oCFLEvento.BeforeAction Then

                        If oCFLEvento.SelectedObjects Is Nothing = False Then

                            Select Case oCFLEvento.ChooseFromListUID

                                ' Writes both code and name through the data sources, so the bound
                                ' fields and the values MakeQuery reads stay in step.
                                Case txtCodBP.ChooseFromListUID
                                    SetUdsValue(Me.Form, UID_txtCodBp, oCFLEvento.SelectedObjects.GetValue(UID_ColCardCode, 0).ToString)
                                    SetUdsValue(Me.Form, UID_txtRagSoc, oCFLEvento.SelectedObjects.GetValue(UID_ColCardName, 0).ToString)

                                Case txtContoBancaDefault.ChooseFromListUID
                                    SetUdsValue(Me.Form, UID_txtContoBancaDefault, oCFLEvento.SelectedObjects.GetValue("AcctCode", 0).ToString)
                                    Me.lblContoBancaDefault.Caption = oCFLEvento.SelectedObjects.GetValue("AcctName", 0).ToString

                            End Select

                        End If

                    End If

                Case BoEventTypes.et_FORM_RESIZE

                    ' The two narrow column widths are reapplied on each resize.
                    Me.SetColumnsWidth()

                Case BoEventTypes.et_FORM_UNLOAD

                    ' Unregisters this form type's filter and the handlers so the closed form no
                    ' longer takes events.
                    Me.RemoveFilters()
                    Me.RemoveHandlers()

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Hides the DocEntry column title, makes the payment method column editable so
    ''' AggiornaModalitaPagamentoGriglia can react to it, and sets up the branch and distribution
    ''' rule columns.
    ''' </summary>
    Private Sub SetGrid()

        ' rimuove titolo colonna righe (chiave interna) 
        Me.grdPagamenti.Columns.Item(UID_ColDocEntry).TitleObject.Caption = ""

        ' la colonna combo Modalità di pagamento è editabile 
        Me.grdPagamenti.Columns.Item(UID_ColModalitaPagamento).Editable = True

        ' colonna filiale
        Me.ColFiliale.Visible = Servizi.Context.B1Params.FilialiMultipleAttive
        Me.ColFiliale.Editable = False
        Me.ColFiliale.DisplayType = BoComboDisplayType.cdt_Description

        ' colonne regole di distribuzione
        GridHelper.ImpostaColonneRegoleDiDistribuzione(Me.grdPagamenti,
                                                            UID_ColCodiceRegolaDistribuzione1, UID_ColCodiceRegolaDistribuzione2, UID_ColCodiceRegolaDistribuzione3,
                                                            UID_ColCodiceRegolaDistribuzione4, UID_ColCodiceRegolaDistribuzione5)

    End Sub

    ''' <summary>
    ''' Fixed widths for the tick box column and the link column, which only show a box and an
    ''' arrow.
    ''' </summary>
    Private Sub SetColumnsWidth()

        Me.grdPagamenti.Columns.Item(UID_ColSel).Width = 27
        Me.grdPagamenti.Columns.Item(UID_ColDocEntry).Width = 17

    End Sub

#Region " Seleziona/deseleziona tutto "

    ''' <summary>
    ''' Does nothing on an empty grid. Each row's Sel is set and passed to _SelColChecked, which
    ''' proposes the residual or zeroes the amounts. The selected total is computed once after the
    ''' loop rather than per row, and the final click lands on the first row's CardCode cell.
    ''' </summary>
    Private Sub SelezionaTutto(sel As Boolean)

        If Me.grdPagamenti.Rows.Count = 0 Then Exit Sub

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

        Dim dt As DataTable = Me.grdPagamenti.DataTable

        Try

            Me.Form.Freeze(True)

            For i As Integer = 0 To dt.Rows.Count - 1

                dt.SetValue(Me.UID_ColSel, i, IIf(sel, "Y", "N").ToString)
                Me._SelColChecked(sel, i, dt)

            Next

            Me.CalcolaMostraImportoRateSelezionate()

            Me.grdPagamenti.Columns.Item(Me.UID_ColCardCode).Click(0)

            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)

        Catch ex As Exception

            ' Clears the progress message before the exception goes up to the event handler.
            StatusBarMsg("", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_None)
            Throw

        Finally

            Me.Form.Freeze(False)

        End Try

    End Sub

#End Region

    ' al click/enter/spazio
    Private Sub SelColChecked(checked As Boolean, row As Integer)

        ' The single-row counterpart of SelezionaTutto: it updates the row, then recomputes the
        ' selected total, with the form frozen.
        Me.Form.Freeze(True)

        Try

            Me._SelColChecked(checked, row, Me.grdPagamenti.DataTable)
            Me.CalcolaMostraImportoRateSelezionate()

        Finally

            Me.Form.Freeze(False)

        End Try

    End Sub

    ''' <summary>
    ''' When ticked, TotPag gets the residual only if it is 0, so an amount already entered is kept;
    ''' a residual of 250 with TotPag 0 becomes 250. When unticked, payment and discount go back to
    ''' 0. The grid's row selection is kept in step with the tick, and the DataTable is passed in so
    ''' SelezionaTutto can reuse one reference.
    ''' </summary>
    Private Sub _SelColChecked(checked As Boolean, row As Integer, dt As DataTable)

        If checked Then

            ' importo pagamento: proposta residuo se non già caricato
            If CDbl(dt.GetValue(Me.UID_ColTotPag, row)) = 0 Then

                Dim residuo As Double = CDbl(dt.GetValue(Me.UID_ColResiduoRata, row))

                dt.SetValue(Me.UID_ColTotPag, row, residuo)

            End If

            Me.grdPagamenti.Rows.SelectedRows.Add(row)

        Else

            ' azzera totale importo pagamento e sconto
            dt.SetValue(Me.UID_ColTotPag, row, 0)
            dt.SetValue(Me.UID_ColImportoSconto, row, 0)

            Me.grdPagamenti.Rows.SelectedRows.Remove(row)

        End If

    End Sub

    ' totale importo rate selezionate
    Private Sub CalcolaMostraImportoRateSelezionate()

        ' Sums TotPag over all rows rather than only ticked ones; this gives the same result
        ' because unticked rows are held at 0. Decimal is used for the sum and converted to Double
        ' only for formatting.
        Dim importoSelezionato As Decimal = 0

        With Me.grdPagamenti.DataTable

            For i As Integer = 0 To .Rows.Count - 1
                importoSelezionato += CDec(.GetValue(Me.UID_ColTotPag, i))
            Next

        End With

        Me.txtImportoRateSelezionate.String = MoneyToString(Convert.ToDouble(importoSelezionato), BoMoneyPrecisionTypes.mpt_Sum)

    End Sub

    ''' <summary>
    ''' SetData's errors are caught here and shown in a message box, so a failed load does not leave
    ''' the event unhandled.
    ''' </summary>
    Private Sub Manage_cmdCaricaDocumenti_Click()

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

        Try

            Me.SetData()

            If Me.grdPagamenti.Rows.Count = 0 Then
                StatusBarMsg("Nessun documento trovato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Else
                StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            End If

        Catch ex As Exception

            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.Message)

        End Try

    End Sub

    Private Sub Manage_cmdRegistraPagamento_Click()

        ' Nothing happens unless the user picks the first button, "Si". The prompt mentions when
        ' one payment per installment will be created.
        If sboApp.MessageBox($"Si conferma la registrazione dei pagamenti in entrata {If(Me.chkCreaUnPagamentoPerOgniRata.Checked, "(un pagamento per ogni rata)", "")} ?",
                             1, "Si", "No") <> 1 Then Exit Sub

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

        ' Validation runs after the confirmation. On failure the status bar holds the specific
        ' error, and focus has often been moved to the offending cell.
        If Not ControllaDati() Then Exit Sub

        If Not DomandaWarningContanti() Then Exit Sub

        Try

            ' All payments are posted inside one company transaction, so an error on any of them
            ' rolls back the ones already added. CreateSaveList runs inside it as the argument, so
            ' a missing DTO also aborts before anything is written.
            Company.StartTransaction()

            Me.Salva(Me.CreateSaveList)

            Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)

            ' The cash field is reset so the next batch starts from zero received.
            Me.txtContantiRicevuti.Value = "0"

            StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)

            ' Reloading is optional; without it the grid keeps the rows and amounts just posted.
            If sboApp.MessageBox("Aggiornare l'elenco dei documenti?", 1, "Si", "No") = 1 Then

                Me.AggiornaElencoDocumenti()

            End If

        Catch ex As Exception

            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            LogException(ex)
            ' Rolls back only while the transaction is still open; an error raised after the
            ' commit leaves the posted payments in place.
            If Company.InTransaction Then Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
            sboApp.MessageBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure: total not zero, transfer date set, series
    ''' chosen, then per ticked row payment &gt; 0, payment &lt;= residual, payment + discount &lt;=
    ''' residual and a bank account available. For example, residual 100, payment 90 and discount 15
    ''' give 105 &gt; 100, and focus goes to the discount cell.
    ''' </summary>
    Private Function ControllaDati() As Boolean

        ' importo totale
        If Val(Me.txtImportoRateSelezionate.Value) = 0 Then
            StatusBarMsg("L'importo totale dei pagamenti non può essere 0.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        ' data bonifico valorizzata
        If Me.txtDataBonifico.Value.Trim = "" Then
            Me.txtDataBonifico.Active = True
            StatusBarMsg("Indicare la data del bonifico.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        ' serie selezionata
        If Me.cboSerie.Selected Is Nothing OrElse Me.cboSerie.Selected.Value = "" Then
            Me.cboSerie.Active = True
            StatusBarMsg("Indicare la serie di numerazione per il pagamento.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False
        End If

        Dim dt As Global.SAPbouiCOM.DataTable
        Dim i As Integer
        Dim importoRataSelezionata As Double, importoPagamento As Double, importoSconto As Double

        dt = Me.grdPagamenti.DataTable

        For i = 0 To dt.Rows.Count - 1

            If (dt.GetValue(Me.UID_ColSel, i).ToString = "Y") Then

                importoRataSelezionata = CDbl(dt.GetValue(Me.UID_ColResiduoRata, i))
                importoPagamento = CDbl(dt.GetValue(Me.UID_ColTotPag, i))
                importoSconto = CDbl(dt.GetValue(Me.UID_ColImportoSconto, i))

                ' importo pagamento > 0
                If (importoPagamento = 0) Then
                    StatusBarMsg("Indicare l'importo del pagamento.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Me.grdPagamenti.Columns.Item(Me.UID_ColTotPag).Click(i)
                    Return False
                End If

                ' importo pagamento <= residuo rata
                If (importoPagamento > importoRataSelezionata) Then
                    StatusBarMsg("L'importo del pagamento supera il residuo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Me.grdPagamenti.Columns.Item(Me.UID_ColTotPag).Click(i)
                    Return False
                End If

                ' somma importo pagamento e sconto <= residuo rata
                If (importoPagamento + importoSconto > importoRataSelezionata) Then
                    StatusBarMsg("L'importo del pagamento e dello sconto supera il residuo.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Me.grdPagamenti.Columns.Item(Me.UID_ColImportoSconto).Click(i)
                    Return False
                End If

                ' se modalità di pagamento richiede un conto bancario, verifica che sia stato indicato
                If String.IsNullOrWhiteSpace(dt.GetValue(Me.UID_ColCodiceContoBanca, i)) And
                       String.IsNullOrWhiteSpace(Me.txtContoBancaDefault.String) Then

                    StatusBarMsg(
                        "La modalità pagamento '" & CStr(dt.GetValue(Me.UID_ColModalitaPagamento, i)) & "' non ha un numero di conto associato oppure la relativa banca interna non ha un Conto Co.Ge. Eventualmente indicare il Conto Co.Ge. da utilizzare.",
                        BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Me.grdPagamenti.Columns.Item(Me.UID_ColModalitaPagamento).Click(i)
                    Return False

                End If

            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns True without asking when the cash received equals the selected total. Otherwise the
    ''' user must confirm: cash 0 against a selected 150 shows the warning, and answering "No"
    ''' cancels the posting. Both values are read from the data sources and compared as Decimal.
    ''' </summary>
    Private Function DomandaWarningContanti() As Boolean

        Dim contanti As Decimal, selezionatoPagamenti As Decimal

        contanti = UdsStringToDecimal(GetUdsValue(Me.Form, UID_txtContantiRicevuti))
        selezionatoPagamenti = UdsStringToDecimal(GetUdsValue(Me.Form, UID_txtImportoRateSelezionate))

        ' contanti differiscono da selezionato pagamenti e rate
        If contanti = selezionatoPagamenti Then

            Return True

        Else

            Dim msg As String

            msg = "Attenzione: l'importo dei contanti ricevuti differisce da quello delle rate selezionate." & vbCrLf & "Continuare?"

            If sboApp.MessageBox(msg, 1, "Si", "No") = 1 Then

                Return True

            Else

                Return False

            End If

        End If

    End Function

    ' recupera il DTO della rata corrispondente alla riga della griglia, aggiornato con i valori inseriti
    Private Function GetDtoByRowIndex(rowIndex As Integer) As DtoPagamentoMassivoEntrata

        Dim dt As DataTable = Me.grdPagamenti.DataTable
        Dim idDto As String
        Dim dto As DtoPagamentoMassivoEntrata

        idDto = CStr(dt.GetValue(Me.UID_ColIdDto, rowIndex))

        dto = Me._ListaRate.FirstOrDefault(Function(d) d.IdDto = idDto)

        If dto IsNot Nothing Then
            dto.ImportoPagamento = CDbl(dt.GetValue(Me.UID_ColTotPag, rowIndex))
            dto.ModalitaPagamento = CStr(dt.GetValue(Me.UID_ColModalitaPagamento, rowIndex))
            dto.ImportoSconto = CDbl(dt.GetValue(Me.UID_ColImportoSconto, rowIndex))
            dto.CodiceContoBanca = CStr(dt.GetValue(Me.UID_ColCodiceContoBanca, rowIndex))
            dto.ImportoSconto = CDbl(dt.GetValue(Me.UID_ColImportoSconto, rowIndex))
        End If

        Return dto

    End Function

#Region " Salvataggio Valori "

    ' salvataggio
    Private Sub Salva(lista As IList(Of DtoPagamentoMassivoEntrata))

        ' The selected option chooses the receipt type, customer or supplier. ControllaDati has
        ' already ensured a series and a transfer date, so CInt and StringToDate receive non-empty
        ' values.
        Dim tipoPagamento As BoRcptTypes

        Select Case True

            Case Me.optTipoPagCliente.Selected : tipoPagamento = BoRcptTypes.rCustomer

            Case Me.optTipoPagFornitore.Selected : tipoPagamento = BoRcptTypes.rSupplier

        End Select

        ServiziPagamentoMassivoEntrata.Salva(tipoPagamento, lista, CInt(Me.cboSerie.Selected.Value), Me.txtDataBonifico.String.StringToDate, Me.txtRiferimento.Value, Me.txtContoBancaDefault.Value, Me.chkCreaUnPagamentoPerOgniRata.Checked)

    End Sub

    ' creazione lista pagamenti da salvare
    Private Function CreateSaveList() As IList(Of DtoPagamentoMassivoEntrata)

        ' Only rows that are ticked and have TotPag > 0 are posted, in grid order. A ticked row
        ' with no matching DTO throws a ValidationException, which
        ' Manage_cmdRegistraPagamento_Click turns into a rollback and a message asking the user to
        ' reload.
        Dim lista As New List(Of DtoPagamentoMassivoEntrata)
        Dim dt As DataTable = Me.grdPagamenti.DataTable
        Dim dto As DtoPagamentoMassivoEntrata

        For i As Integer = 0 To dt.Rows.Count - 1

            ' solo pagamenti delle rate selezionate
            If CStr(dt.GetValue(Me.UID_ColSel, i)) = "Y" AndAlso CDec(dt.GetValue(Me.UID_ColTotPag, i)) > 0 Then

                dto = Me.GetDtoByRowIndex(i)

                If dto Is Nothing Then
                    ' il rowIndex if based 1, mentre i primi indici dei DTO generati mediante cast delle rowIndex erano index based 0
                    ' questo fa sì che, in caso di datatable trasposto e con cambiamenti delle posizioni delle righe (ad esempio a seguito di cancellazioni)
                    ' si iniziino a creare problemi. Per evitare ciò, dalla versione 4.1.3.4 usiamo l'ID del DTO come shiftnote per risalire al
                    ' rispettivo DTO, ma essendo d'ora in avanti GetDtoByRowIndex a partire da un rowindex basato 1, potrebbe essere possibile
                    ' che sia necessario modificare CreateSaveList al fine di fornire la rowIndex basata 1 invece che quella 0
                    ' In ogni caso, la situazione che genera questa eccezione è una di quelle che generano la visualizzazione e sovrapposizione
                    ' di informazioni non corrette di righe differenti, per cui non è stato ancora pensato a un modo robusto e stato-safe per
                    ' gestirla e probabilmente, se mostrata frequentemente, andrà semplicemente accettata e documentata ai clienti.
                    Throw New ValidationException($"Rata indice {i} non trovata.{vbCrLf}Ricaricare l'elenco delle rate.")
                End If

                lista.Add(dto)

            End If

        Next

        Return lista

    End Function

#End Region

#Region " Lettura Barcode "

    ''' <summary>
    ''' Parses and checks the barcode, then queries open sales invoice installments with the current
    ''' filters plus the scanned DocEntry, and appends them ticked. The field is cleared after any
    ''' non-blank attempt, found or not, so the next scan starts empty.
    ''' </summary>
    Private Sub AggiungiDocumentoByBarcode()

        Try

            Dim barcode As String

            barcode = Me.txtBarcode.String

            If (Not String.IsNullOrWhiteSpace(barcode)) Then

                Dim objType As Integer?
                Dim docEntry As Integer?
                Dim listaDocumenti As IList(Of DtoPagamentoMassivoEntrata)
                Dim dto As DtoPagamentoMassivoEntrataQuery

                ParseBarcode(barcode, objType, docEntry)

                If ValidaBarcode(objType, docEntry) Then

                    dto = MakeQuery()
                    dto.DocEntries.Add(docEntry.Value)
                    ' Always queries sales invoices, consistent with ValidaBarcode, which accepts
                    ' only that object type.
                    listaDocumenti = ServiziPagamentoMassivoEntrata.GetRateAperteFattureVendita(dto)

                    If listaDocumenti.Any() Then
                        Me.AggiungiRate(listaDocumenti)
                    Else
                        StatusBarMsg("Documento non trovato o non corrispondente ai filtri impostati.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    End If

                End If

                Me.txtBarcode.Value = ""

            End If

        Catch ex As Exception

            LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString())

        End Try

    End Sub

    ''' <summary>
    ''' Splits on "-" and takes the first two parts. "17-250" gives objType 17 and docEntry 250, and
    ''' "1-2-3" gives 1 and 2. A non-numeric part makes CInt throw, and both outputs go back to
    ''' Nothing. Text without a dash also leaves both Nothing; each failure shows the format error.
    ''' </summary>
    Private Sub ParseBarcode(barcode As String, ByRef objType As Integer?, ByRef docEntry As Integer?)

        objType = Nothing
        docEntry = Nothing

        If barcode.Contains("-") Then

            Try

                objType = CInt(barcode.Split("-"c)(0))
                docEntry = CInt(barcode.Split("-"c)(1))

            Catch ex As Exception
                objType = Nothing
                docEntry = Nothing
                StatusBarMsg("Formato barcode errato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            End Try

        Else

            StatusBarMsg("Formato barcode errato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' Accepts only ObjectType.OINV with a DocEntry. A missing objType returns False without a
    ''' message, because ParseBarcode has already reported the format error.
    ''' </summary>
    Private Function ValidaBarcode(ByRef objType As Integer?, docEntry As Integer?) As Boolean

        If objType.HasValue Then

            Select Case objType.Value

                Case ObjectType.OINV

                Case Else

                    StatusBarMsg("Tipo documento non supportato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                    Return False

            End Select

        Else

            Return False

        End If

        If docEntry Is Nothing Then

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' New rows are appended both to _ListaRate and to the grid without clearing, then ticked with
    ''' their residual proposed. When the list already exists, one document already present by
    ''' DocEntry stops the whole batch before anything is added.
    ''' </summary>
    Private Sub AggiungiRate(rate As IList(Of DtoPagamentoMassivoEntrata))

        Me.Form.Freeze(True)

        Dim dt As DataTable

        Try

            If _ListaRate Is Nothing Then
                _ListaRate = New List(Of DtoPagamentoMassivoEntrata)
            Else
                For Each dto As DtoPagamentoMassivoEntrata In rate
                    If _ListaRate.Any(Function(r) r.DocEntry = dto.DocEntry) Then
                        StatusBarMsg("Il documento " & dto.NumDoc & " è già presente nell'elenco.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                        ' Exit Sub inside the Try still runs the Finally, so the form is unfrozen.
                        Exit Sub
                    End If
                Next
            End If

            DirectCast(_ListaRate, List(Of DtoPagamentoMassivoEntrata)).AddRange(rate)

            Me.CaricaGriglia(rate, False)

            dt = Me.grdPagamenti.DataTable

            Dim rowIndex As Integer

            If (rate.Any) Then

                ' Appended rows sit at the end of the grid, so the loop walks back from the last
                ' row rate.Count times. With 5 existing rows and 3 added, rows 7, 6 and 5 are
                ' ticked.
                rowIndex = dt.Rows.Count - 1

                For i As Integer = 1 To rate.Count
                    dt.SetValue(Me.UID_ColSel, rowIndex, "Y")
                    Me._SelColChecked(True, rowIndex, dt)
                    rowIndex -= 1
                Next

            End If

            '____________________________________________________________________________________________________
            ' BUG: SAPbouiCOM.Grid.DataTable -> Metodo ExecuteQuery() utilizzato in GetRateAperteFattureVendita
            '      distrugge la validità di IRow.IsSelected. Dopo l'esecuzione della query è necessario forzare
            '      la selezione di tutte le righe precedentemente selezionate, appena prima di utilizzare il metodo
            '      IRow.IsSelected.
            '____________________________________________________________________________________________________

            For i As Integer = 0 To dt.Rows.Count - 1
                If (CStr(dt.GetValue(Me.UID_ColSel, i)) = "Y") AndAlso Me.grdPagamenti.Rows.IsSelected(i) = False Then
                    Me.grdPagamenti.Rows.SelectedRows.Add(i)
                End If
            Next
            '____________________________________________________________________________________________________

            Me.CalcolaMostraTotali(Me._ListaRate)

            ' Must follow CalcolaMostraTotali, which resets the selected total to "0"; this
            ' recomputes it from the TotPag column, including rows ticked before the append.
            Me.CalcolaMostraImportoRateSelezionate()

            StatusBarMsg("Documento aggiunto.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)

        Catch ex As Exception

            ' The exception goes up unchanged to the barcode or search handler, which logs and
            ' reports it.
            Throw

        Finally
            Me.Form.Freeze(False)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Opens an invoice search through ChooseFromListHelper. The three handlers are attached for
    ''' each opening and detached by CflFormClosesHandler, so repeated searches do not pile up
    ''' handlers.
    ''' </summary>
    Private Sub MostraRicercaDocumenti()

        ' modalità estrazione documenti non supportata per documenti di acquisto
        If (Me.optTipoPagFornitore.Selected) Then

            StatusBarMsg("Non supportato per documenti di acquisto.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Exit Sub

        End If

        Dim cfl As New ChooseFromListHelper(BoObjectTypes.oInvoices, True)

        ' gestisce imposta condizioni
        AddHandler cfl.GetConditions, AddressOf GetConditionsHandler

        ' gestisce pressione tasto submit
        AddHandler cfl.SelezioneEffettuata, AddressOf SelezioneEffettuataHandler

        ' gestione evento chiusura della form di selezione
        AddHandler cfl.CflFormClosed, AddressOf CflFormClosesHandler

        cfl.Show()

    End Sub

    ''' <summary>
    ''' Mirrors the form filters on the invoice list: status open and PaidToDate &lt; DocTotal (a
    ''' field-to-field comparison), plus each set filter. Before a condition is added, the previous
    ''' one gets cr_AND, so the chain is all ANDs and the last condition has no relationship. With
    ''' only a partner code set, the list is DocStatus AND PaidToDate &lt; DocTotal AND CardCode.
    ''' </summary>
    Private Sub GetConditionsHandler(cfl As SAPbouiCOM.ChooseFromList)

        Dim conditions As SAPbouiCOM.Conditions
        Dim condition As SAPbouiCOM.Condition
        Dim dto As DtoPagamentoMassivoEntrataQuery

        conditions = cfl.GetConditions()

        condition = conditions.Add()
        condition.Alias = "DocStatus"
        condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        condition.CondVal = "O"
        condition.Relationship = SAPbouiCOM.BoConditionRelationship.cr_AND

        condition = conditions.Add()
        condition.Alias = "PaidToDate"
        condition.Operation = SAPbouiCOM.BoConditionOperation.co_LESS_THAN
        condition.CompareFields = True
        condition.ComparedAlias = "DocTotal"

        dto = MakeQuery()

        If dto.DataScadenzaDa.HasValue Then
            condition.Relationship = SAPbouiCOM.BoConditionRelationship.cr_AND
            condition = conditions.Add()
            condition.Alias = "DocDueDate"
            condition.Operation = SAPbouiCOM.BoConditionOperation.co_GRATER_EQUAL
            ' Dates go into the condition as yyyyMMdd text.
            condition.CondVal = dto.DataScadenzaDa.Value.ToString("yyyyMMdd")
        End If

        If dto.DataScadenzaA.HasValue Then
            condition.Relationship = SAPbouiCOM.BoConditionRelationship.cr_AND
            condition = conditions.Add()
            condition.Alias = "DocDueDate"
            condition.Operation = SAPbouiCOM.BoConditionOperation.co_LESS_EQUAL
            condition.CondVal = dto.DataScadenzaA.Value.ToString("yyyyMMdd")
        End If

        If (dto.ModalitaPagamento <> "") Then
            condition.Relationship = SAPbouiCOM.BoConditionRelationship.cr_AND
            condition = conditions.Add()
            condition.Alias = "PeyMethod"
            condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
            condition.CondVal = dto.ModalitaPagamento
        End If

        If dto.IdCondizionePagamento.HasValue Then
            condition.Relationship = SAPbouiCOM.BoConditionRelationship.cr_AND
            condition = conditions.Add()
            condition.Alias = "GroupNum"
            condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
            condition.CondVal = dto.IdCondizionePagamento.Value
        End If

        If (dto.CardCode <> "") Then
            condition.Relationship = SAPbouiCOM.BoConditionRelationship.cr_AND
            condition = conditions.Add()
            condition.Alias = UID_ColCardCode
            condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
            condition.CondVal = dto.CardCode
        End If

        If dto.IdFiliale.HasValue Then
            condition.Relationship = SAPbouiCOM.BoConditionRelationship.cr_AND
            condition = conditions.Add()
            condition.Alias = "BPLId"
            condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
            condition.CondVal = dto.IdFiliale.Value
        End If

        cfl.SetConditions(conditions)

    End Sub

    ''' <summary>
    ''' Collects the DocEntry of every chosen invoice, queries their open installments with the
    ''' current filters and appends them through AggiungiRate. An empty result only shows the
    ''' not-found message.
    ''' </summary>
    Private Sub SelezioneEffettuataHandler(cflEvent As SAPbouiCOM.ChooseFromListEvent)

        Try

            If (cflEvent.SelectedObjects.Rows.Count > 0) Then

                Dim entries As New List(Of Integer)
                Dim listaDocumenti As IList(Of DtoPagamentoMassivoEntrata)
                Dim dto As DtoPagamentoMassivoEntrataQuery

                For i As Integer = 0 To cflEvent.SelectedObjects.Rows.Count - 1
                    entries.Add(CInt(cflEvent.SelectedObjects.GetValue(Me.UID_ColDocEntry, i)))
                Next

                dto = MakeQuery()
                dto.DocEntries.AddRange(entries)
                listaDocumenti = ServiziPagamentoMassivoEntrata.GetRateAperteFattureVendita(dto)

                If listaDocumenti.Any Then
                    Me.AggiungiRate(listaDocumenti)
                Else
                    StatusBarMsg("Documento non trovato o non corrispondente ai filtri impostati.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                End If

            End If

        Catch ex As Exception

            LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox("Errore durante l'operazione." & ex.ToString())

        End Try

    End Sub

    ''' <summary>
    ''' Detaches the three handlers registered in MostraRicercaDocumenti from the closing helper
    ''' instance, so it no longer calls back into this form.
    ''' </summary>
    Private Sub CflFormClosesHandler(istanza As ChooseFromListHelper)

        RemoveHandler istanza.GetConditions, AddressOf GetConditionsHandler
        RemoveHandler istanza.SelezioneEffettuata, AddressOf SelezioneEffettuataHandler
        RemoveHandler istanza.CflFormClosed, AddressOf CflFormClosesHandler

    End Sub

    ' calcola e imposta l'importo dello sconto automatico per una rata
    Private Sub CalcolaImpostaImportoSconto(riga As Integer)

        Dim dt As DataTable = Me.grdPagamenti.DataTable
        Dim importoRataSelezionata As Decimal, importoPagamento As Decimal

        importoRataSelezionata = CDec(dt.GetValue(Me.UID_ColResiduoRata, riga))
        importoPagamento = CDec(dt.GetValue(Me.UID_ColTotPag, riga))

        dt.SetValue(Me.UID_ColImportoSconto, riga, Convert.ToDouble(ServiziPagamentoMassivoEntrata.CalcolaImportoSconto(importoRataSelezionata, importoPagamento)))

    End Sub

    ' aggiornamento elenco documenti: ricaricamento documenti esistenti con pulizia righe già saldate rimaste in elenco con sconti automatici e carico
    ' delle rate create dai salvataggi in scrittura
    Private Sub AggiornaElencoDocumenti()

        StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

        Me.Form.Freeze(True)

        Try

            If (Me.optTipoPagCliente.Selected) Then

                ' per le fatture di vendita le rate in griglia possono essere pulite dopo il pagamento, essendoci l'appoggio al puntatore della
                ' fattura, che quindi deve essere applicata come filtro di selezione, impostando il fascione delle rate al suo valore originale

                Dim dto As New DtoPagamentoMassivoEntrataQuery
                Dim docEntries As New List(Of Integer)

                ' The list is filled through the query's own DocEntries collection, so the entries
                ' added below end up in the query object.
                docEntries = dto.DocEntries

                docEntries.AddRange(
                    Me._ListaRate.Select(Function(Rata) Rata.DocEntry)) ' tutti i documenti con rate caricati

                Me._ListaRate = ServiziPagamentoMassivoEntrata.GetRateAperteFattureVendita(dto)

                Me.CaricaGriglia(Me._ListaRate)

                Me.CalcolaMostraTotali(Me._ListaRate)

            Else

                Me.SetData()

            End If

            If Me.grdPagamenti.Rows.Count = 0 Then
                StatusBarMsg("Nessun documento trovato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
            Else
                StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
            End If

        Catch ex As Exception

            LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.ToString)

        Finally

            Me.Form.Freeze(False)

        End Try

    End Sub

    ' svuotamento griglia rate/pagamenti
    Private Sub SbiancaGriglia()

        ' Replaces the list with an empty one and reloads the grid from it, so every row, tick and
        ' total goes back to zero.
        Me.Form.Freeze(True)

        Try

            Me._ListaRate = New List(Of DtoPagamentoMassivoEntrata)

            Me.CaricaGriglia(Me._ListaRate)
            Me.CalcolaMostraTotali(Me._ListaRate)
            Me.CalcolaMostraImportoRateSelezionate()

        Catch ex As Exception

            LogException(ex)
            StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            sboApp.MessageBox(ex.ToString)

        Finally

            Me.Form.Freeze(False)

        End Try

    End Sub

    ' Modifica dati riga griglia
    Private Sub AggiornaModalitaPagamentoGriglia(riga As Integer)

        ' Looks up the bank account of the payment method now in the row and stores it, possibly
        ' blank; ControllaDati then requires the default account for a blank one.
        Dim contoBanca As String = ""

        contoBanca = ServiziPagamentoMassivoEntrata.GetContoBancaByPagamento(Me.grdPagamenti.DataTable.GetValue(UID_ColModalitaPagamento, riga))

        Me.grdPagamenti.DataTable.SetValue(UID_ColCodiceContoBanca, riga, contoBanca)

    End Sub

    ''' <summary>
    ''' Closing the form leads to the FORM_UNLOAD event, where filters and handlers are removed.
    ''' </summary>
    Public Sub Close()

        Me.Form.Close()

    End Sub

#End Region

End Class
