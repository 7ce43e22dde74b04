' Builds and runs an SAP Business One form that lists leasing installments falling due, with a
' yearly summary beside it. The constructor creates the form from an XML resource, binds its
' fields to user data sources, registers the event filter and handlers, and links the code and
' contract fields to choose-from-list pickers. When the OK button is pressed, SetData reads the
' filters, asks ServiziContrattoLeasing for the detail and per-year lists, and fills both grids.
' FormattaGriglia then shades the rows and colours concluded contracts. Events are matched against
' FormUniqueID, and the filter and handlers are removed when the form unloads.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports System.Runtime.InteropServices
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.Servizi

Partial Public Class frmProspettoLeasingScadenze

#Region "Costanti"

    ''' <summary>
    ''' Used both as the form type at creation and as the key for adding and removing event filters,
    ''' so the two must stay the same value.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_PROSPETTO_SCADENZE_LEASING

    'Controlli UDS
    Private Const UID_txtCodiceBP As String = "5"
    ''' <summary>
    ''' These item IDs must match the items in the ProspettoLeasingScadenze XML resource, since
    ''' SetControls and SetUDSAndBind look items up by them.
    ''' </summary>
    Private Const UID_txtRagioneSociale As String = "8"
    Private Const UID_txtNumeroContratto As String = "7"
    Private Const UID_txtData As String = "14"

    Private Const UID_grdProspetto As String = "grdProsp"

    Private Const UID_grdRiepilogoAnno As String = "grpRiepAnn"

    Private Const UID_chkIncludiConclusi As String = "16"

    Private Const UID_CflBP As String = "CFL_BP"
    Private Const UID_CflContratto As String = "CFL_CONLEA"

    'Bottoni
    Private Const UID_cmdOk As String = "cmdOk"

    'Colonne
    Private Const UID_ColCodiceBP As String = "CodiceBP"
    ''' <summary>
    ''' Column UIDs must match the DataTable column names of the grids in the XML; UID_ColAnno,
    ''' UID_ColImpScaAnno and UID_ColIvatoAnno are shared by both grids.
    ''' </summary>
    Private Const UID_ColRagSoc As String = "RagSoc"
    Private Const UID_ColNumContrat As String = "NumContrat"
    Private Const UID_ColNumRateP As String = "NumRateP"
    Private Const UID_ColValoreBene As String = "ValoreBene"
    Private Const UID_ColImpCanPer As String = "ImpCanPer"
    Private Const UID_ColAnno As String = "Anno"
    Private Const UID_ColNumRatScad As String = "NumRatScad"
    Private Const UID_ColImpScaAnno As String = "ImpScaAnno"
    Private Const UID_ColIvatoAnno As String = "IvatoAnno"

#End Region

#Region "Variabili"

    Private txtCodiceBP As SAPbouiCOM.EditText
    Private txtRagioneSociale As SAPbouiCOM.EditText
    Private txtNumeroContratto As SAPbouiCOM.EditText
    Private txtData As SAPbouiCOM.EditText

    Private grdProspetto As SAPbouiCOM.Grid

    Private grdRiepilogoAnno As SAPbouiCOM.Grid

    Private chkIncludiConclusi As SAPbouiCOM.CheckBox

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

#End Region

#Region "Costruttore"

    ''' <summary>
    ''' Freezing during setup stops the client from repainting while controls, bindings and sizes
    ''' are applied; FormUniqueID is captured here because every event handler compares against it.
    ''' </summary>
    Public Sub New()
        Try
            CreateForm()
            Me.Form.Freeze(True)
            Me.FormUniqueID = Form.UniqueID
            SetForm()
            Me.Form.Freeze(False)
        Catch ex As Exception
            ServiziLog.LogException(ex)
            ' A COMException with error code -10 is only logged; any other failure is also shown
            ' to the user in a message box.
            If (TypeOf ex IsNot COMException OrElse DirectCast(ex, COMException).ErrorCode <> -10) Then
                sboApp.MessageBox($"Errore durante il caricamento della form {Me.FORM_TYPE}: {ex.ToString()}")
            End If
        End Try
    End Sub

#End Region

#Region "Funzioni di Inizializzazione"

    Private Sub CreateForm()

        Dim oFcp As SAPbouiCOM.FormCreationParams
        oFcp = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        oFcp.FormType = FORM_TYPE
        oFcp.XmlData = UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.ProspettoLeasingScadenze)
        ' The unique ID set here becomes Form.UniqueID, the value later stored in FormUniqueID for
        ' event matching.
        oFcp.UniqueID = GenerateFormUID()
        Form = sboApp.Forms.AddEx(oFcp)

    End Sub

    Public Sub Show()
        ' Form stays Nothing if creation failed in the constructor, so Show then does nothing.
        If Form IsNot Nothing Then
            UiUtils.CentraForm(Form)
            Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' SetControls must run first because binding, pickers and ManageFormResize all use the control
    ''' fields it fills.
    ''' </summary>
    Private Sub SetForm()

        SetControls()

        SetUDSAndBind()

        SetEventFilters()

        Me.AddHandlers()

        SetPickers()

        ' Form settings are turned off and the row headers hidden, so the grids show only their
        ' data columns.
        Form.Settings.Enabled = False

        grdProspetto.RowHeaders.Width = 0

        grdRiepilogoAnno.RowHeaders.Width = 0

        Me.ManageFormResize()

    End Sub

    Private Sub SetPickers()

        txtCodiceBP.ChooseFromListUID = UID_CflBP
        txtCodiceBP.ChooseFromListAlias = "CardCode"

        txtNumeroContratto.ChooseFromListUID = UID_CflContratto
        txtNumeroContratto.ChooseFromListAlias = "U_NumContratto"

    End Sub

    Private Sub SetControls()

        txtCodiceBP = Form.Items.Item(UID_txtCodiceBP).Specific
        txtRagioneSociale = Form.Items.Item(UID_txtRagioneSociale).Specific
        txtNumeroContratto = Form.Items.Item(UID_txtNumeroContratto).Specific
        txtData = Form.Items.Item(UID_txtData).Specific

        grdProspetto = Form.Items.Item(UID_grdProspetto).Specific
        grdRiepilogoAnno = Form.Items.Item(UID_grdRiepilogoAnno).Specific

        chkIncludiConclusi = Form.Items.Item(UID_chkIncludiConclusi).Specific

    End Sub

    Private Sub SetUDSAndBind()
        ' Sizes cap input length: 15 characters for the partner code, 100 for the name, 30 for the
        ' contract number; the checkbox is stored as a one-character value.
        AddUDSAndBind(Form, UID_txtCodiceBP, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
        AddUDSAndBind(Form, UID_txtRagioneSociale, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Form, UID_txtNumeroContratto, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 30)
        AddUDSAndBind(Form, UID_txtData, "UDS_4", SAPbouiCOM.BoDataType.dt_DATE)
        AddUDSAndBind(Form, UID_chkIncludiConclusi, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)

    End Sub

    Private Sub SetEventFilters()

        AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)

    End Sub

    Private Sub RemoveFilters()
        RemoveEventFilters(FORM_TYPE)
    End Sub

#End Region

#Region "Gestione Dati"

    Private Sub SetData()

        Me.Form.Freeze(True)

        Try

            ' Left as Nothing when the date field is blank, so the service receives no date
            ' filter.
            Dim Data As DateTime?

            Dim daInserire As IList(Of DtoProspettoScadenzeLeasing) = Nothing
            Dim riepilogoAnno As IList(Of DtoProspettoScadenzeLeasingPerAnno) = Nothing

            If Not String.IsNullOrWhiteSpace(txtData.String) Then
                Data = StringToDate(txtData.String)
            End If

            ' Both lists start as Nothing and are read right after this call, so the call must
            ' leave them non-Nothing or CaricaGriglia fails on Count.
            ServiziContrattoLeasing.GetProspettoRateInScadenza(txtCodiceBP.String, txtNumeroContratto.String, Data, chkIncludiConclusi.Checked, daInserire, riepilogoAnno)

            Me.CaricaGriglia(daInserire)

            Me.CaricaGrigliaRiepilogo(riepilogoAnno)

        Catch ex As Exception
            ServiziLog.LogException(ex)
            Throw
        Finally
            Me.Form.Freeze(False)
        End Try

    End Sub

    Private Sub CaricaGriglia(prosp As IList(Of DtoProspettoScadenzeLeasing))

        Dim dt As SAPbouiCOM.DataTable = grdProspetto.DataTable

        ' Clearing and then adding Count rows at once resizes the table exactly to the list before
        ' SetValue fills each row by index.
        dt.Rows.Clear()
        dt.Rows.Add(prosp.Count)

        For index As Integer = 0 To prosp.Count - 1

            dt.SetValue(UID_ColCodiceBP, index, prosp(index).CodiceBP)
            dt.SetValue(UID_ColRagSoc, index, prosp(index).RagioneSociale)
            dt.SetValue(UID_ColNumContrat, index, prosp(index).NumeroContratto)
            ' Nullable numbers are written as text, so a missing value shows as an empty cell
            ' rather than zero; amounts are converted with CDbl because the DataTable takes Double
            ' values.
            dt.SetValue(UID_ColNumRateP, index, NullableToString(prosp(index).NumeroRatePeriodiche))
            dt.SetValue(UID_ColValoreBene, index, NullableToString(prosp(index).ValoreBene))
            dt.SetValue(UID_ColImpCanPer, index, NullableToString(prosp(index).ImportoCanonePeriodico))
            dt.SetValue(UID_ColAnno, index, prosp(index).Anno)
            dt.SetValue(UID_ColNumRatScad, index, prosp(index).NumeroRateInScadenzaAnno)
            dt.SetValue(UID_ColImpScaAnno, index, CDbl(prosp(index).ImponibileInScadenzaAnno))
            dt.SetValue(UID_ColIvatoAnno, index, CDbl(prosp(index).TotaleIvatoInScadenzaAnno))

        Next

        dt = Nothing

        Me.SetGriglia()

        FormattaGriglia(prosp)

    End Sub

    Private Sub CaricaGrigliaRiepilogo(prosp As IList(Of DtoProspettoScadenzeLeasingPerAnno))

        Dim dt As SAPbouiCOM.DataTable = grdRiepilogoAnno.DataTable

        dt.Rows.Clear()
        dt.Rows.Add(prosp.Count)

        For index As Integer = 0 To prosp.Count - 1

            dt.SetValue(UID_ColAnno, index, prosp(index).Anno)
            dt.SetValue(UID_ColImpScaAnno, index, CDbl(prosp(index).ImponibileInScadenza))
            dt.SetValue(UID_ColIvatoAnno, index, CDbl(prosp(index).TotaleIvatoInScadenza))

        Next

        dt = Nothing

    End Sub

    Private Sub SetGriglia()

    End Sub

    Private Sub FormattaGriglia(prosp As IList(Of DtoProspettoScadenzeLeasing))

        Dim coloreAlternatoChiaro As Boolean = True

        ' RGB packs the colour components into the integer format that SetRowBackColor and
        ' SetCellFontColor take.
        Dim verdino As Integer = RGB(Color.Azure.R, Color.Azure.G, Color.Azure.B)
        Dim grigino As Integer = RGB(231, 231, 231)
        Dim colorViola As Integer = RGB(Color.BlueViolet.R, Color.BlueViolet.G, Color.BlueViolet.B)

        Dim indexNumContr As Integer

        ' CommonSetting addresses columns and rows from 1, so the contract column position is
        ' shifted by one here and every row index is shifted by one below.
        For indexCol As Integer = 0 To grdProspetto.Columns.Count - 1

            If (grdProspetto.Columns.Item(indexCol).UniqueID = UID_ColNumContrat) Then
                indexNumContr = indexCol + 1
                Exit For
            End If

        Next

        Dim commonSetting As SAPbouiCOM.CommonSetting = grdProspetto.CommonSetting
        Dim dt As SAPbouiCOM.DataTable = grdProspetto.DataTable

        Form.Freeze(True)
        Try

            For indexRows As Integer = 0 To grdProspetto.Rows.Count - 1

                ' The shading flips only on rows that carry a partner code, so following rows with
                ' an empty code keep the colour of the row above. Example: codes "C1", "", "C2"
                ' give grey, grey, azure, because the flag starts True and the first flip makes it
                ' False.
                If CStr(dt.GetValue(UID_ColCodiceBP, indexRows)) <> "" Then
                    coloreAlternatoChiaro = Not (coloreAlternatoChiaro)
                End If

                If coloreAlternatoChiaro Then
                    commonSetting.SetRowBackColor(indexRows + 1, verdino)
                Else
                    commonSetting.SetRowBackColor(indexRows + 1, grigino)
                End If

                Dim ctrat As String = CStr(dt.GetValue(UID_ColNumContrat, indexRows))

                If ctrat <> "" Then
                    ' The contract number turns violet if any entry with that number is marked
                    ' concluded; otherwise the font is set to 0, which is black.
                    If prosp.Any(Function(d) d.NumeroContratto = ctrat And d.ContrattoConcluso) Then
                        commonSetting.SetCellFontColor(indexRows + 1, indexNumContr, colorViola)
                    Else
                        commonSetting.SetCellFontColor(indexRows + 1, indexNumContr, 0)
                    End If

                End If

            Next

        Catch ex As Exception
            Throw
        Finally
            Me.Form.Freeze(False)
        End Try

    End Sub

    ''' <summary>
    ''' Formats with two decimals and group separators in the current culture, e.g. 1234.5 becomes
    ''' "1,234.50" under an English culture.
    ''' </summary>
    Private Function NullableToString(value As Decimal?) As String
        If value.HasValue Then
            Return value.Value.ToString("n2")
        Else
            Return ""
        End If
    End Function

    Private Function NullableToString(value As Integer?) As String
        If value.HasValue Then
            Return value.Value
        Else
            Return ""
        End If
    End Function

#End Region

#Region "Gestione Eventi"

    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        ' The filter is registered by form type, so events from other open instances of this form
        ' also arrive here and are ignored.
        If pVal.FormUID = Me.FormUniqueID Then

            ' Before-action events are not handled, so they always pass through unchanged.
            If pVal.BeforeAction Then

                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                    Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST

                    Case SAPbouiCOM.BoEventTypes.et_VALIDATE

                    Case SAPbouiCOM.BoEventTypes.et_GOT_FOCUS

                    Case Else

                End Select

            Else

                Select Case pVal.EventType

                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                        Select Case pVal.ItemUID

                            Case UID_cmdOk

                                Me.Manage_cmdCaricaProspetto_Click()

                        End Select

                        Exit Sub

                    Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST

                        Dim oCFLEvento As SAPbouiCOM.ChooseFromListEvent
                        oCFLEvento = pVal

                        If oCFLEvento.BeforeAction Then
                            Exit Sub
                        End If

                        ' SelectedObjects is Nothing when the picker closes without a choice, so
                        ' the fields keep their old values.
                        If oCFLEvento.SelectedObjects IsNot Nothing Then

                            Select Case oCFLEvento.ChooseFromListUID

                                Case UID_CflBP

                                    ' For partners the first two columns of the first selected row
                                    ' fill the code and the name; the contract picker reads its
                                    ' column by name instead.
                                    AddOn.SetUdsValue(Form, UID_txtCodiceBP, oCFLEvento.SelectedObjects.GetValue(0, 0).ToString())
                                    AddOn.SetUdsValue(Form, UID_txtRagioneSociale, oCFLEvento.SelectedObjects.GetValue(1, 0).ToString())

                                Case UID_CflContratto

                                    AddOn.SetUdsValue(Form, UID_txtNumeroContratto, oCFLEvento.SelectedObjects.GetValue("U_NumContratto", 0).ToString())

                            End Select

                        End If

                        Exit Sub

                    Case SAPbouiCOM.BoEventTypes.et_VALIDATE

                        Select Case pVal.ItemUID

                            ' Clearing the code also clears the name, so the name from an earlier
                            ' choice does not stay next to an empty code.
                            Case UID_txtCodiceBP
                                'reset RS
                                If txtCodiceBP.Value.Trim = "" Then
                                    AddOn.SetUdsValue(Form, UID_txtRagioneSociale, "")
                                End If

                        End Select

                    Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                        Me.ManageFormResize()
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        ' Removing the filter and handlers on unload stops the closed form from
                        ' still receiving events.
                        Me.RemoveFilters()
                        Me.RemoveHandlers()
                    Case Else

                End Select

            End If

        End If

    End Sub

    Private Sub ManageFormResize()

        ' The summary grid has a fixed width and is pinned 20 pixels from the right edge, and the
        ' main grid fills the space left. Example: a form 1000 wide puts the summary at Left 738
        ' and makes the main grid 725 wide.
        grdRiepilogoAnno.Item.Width = 242

        grdRiepilogoAnno.Item.Left = Form.Width - grdRiepilogoAnno.Item.Width - 20

        ' Copying the main grid's height keeps both grids the same height after each resize.
        grdRiepilogoAnno.Item.Height = grdProspetto.Item.Height

        grdRiepilogoAnno.AutoResizeColumns()

        grdProspetto.Item.Width = Form.Width - grdRiepilogoAnno.Item.Width - 33

    End Sub

    Private Function ControllaDati() As Boolean

        ControllaDati = True

    End Function

    Private Sub Manage_cmdCaricaProspetto_Click()

        If ControllaDati() Then

            ' The long warning message stays in the status bar while the query runs, and is
            ' replaced by the short result message afterwards.
            StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            Try

                SetData()

                ' An empty result is reported as a warning, not an error, so the user can tell "no
                ' data" apart from a failure.
                If grdProspetto.Rows.Count = 0 Then
                    StatusBarMsg("Nessun contratto trovato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                Else
                    StatusBarMsg("Operazione terminata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                End If

            Catch ex As Exception

                StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                ' Errors rethrown by SetData appear here, with the exception message shown in a
                ' message box.
                sboApp.MessageBox(ex.Message)

            End Try

        End If

    End Sub

#End Region

    Public Sub Close()
        ' Closing the form raises the unload event, which removes the filter and handlers.
        Form.Close()
    End Sub

End Class
