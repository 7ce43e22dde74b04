' Collects the parameters for generating provisional journal entries: the closing date and series,
' an optional opening date and series, and two account codes. The constructor creates the form,
' binds each control to a user data source, registers filters, handlers and choose-from-list
' pickers, and then fills the closing date and its series combo. Changing a date reloads that
' date's series combo. Picking an account from a list writes its AcctCode into the bound data
' source. OK validates the input, asks for confirmation, raises OkPremuto with the parsed values
' and closes the form. Form unload removes the filters and handlers.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi

Partial Friend Class frmGeneraPrimaNotaProvvisorie

    Private FORM_TYPE As String = mdlCostantiUtente.FORM_TYPE_GENERA_PRIMA_NOTA_PROVVISORIE

    Private Const UID_txtDataPnChiusura As String = "txtDataCh"
    Private Const UID_cboSeriePnChiusura As String = "cboSerieCh"
    Private Const UID_chkGeneraPnApertura As String = "chkGenerAp"
    Private Const UID_txtDataPnApertura As String = "txtDataAp"
    Private Const UID_cboSeriePnApertura As String = "cboSerieAp"
    Private Const UID_txtContoRisconto As String = "txtContoRi"
    Private Const UID_txtContoRateo As String = "txtContoRa"

    Private Const UID_cmdOk As String = "cmdOk"
    Private Const UID_CflContRisconto As String = "CFL_CntRis"
    Private Const UID_CflContRateo As String = "CFL_CntRat"

#Region " "


    Private cboSeriePnChiusura As SAPbouiCOM.ComboBox
    Private cboSeriePnApertura As SAPbouiCOM.ComboBox
    Private txtContoRisconto As SAPbouiCOM.EditText
    Private txtContoRateo As SAPbouiCOM.EditText
    Private txtDataPnApertura As SAPbouiCOM.EditText
    Private txtDataPnChiusura As SAPbouiCOM.EditText

    Private chkGeneraPnApertura As SAPbouiCOM.CheckBox


#End Region

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String
    Private _OwnerUID As String = ""

    Friend Event OkPremuto(ByVal dataChiusura As Date, ByVal serieChiusura As Integer, ByVal generaPrimaNotaApertura As Boolean, ByVal dataApertura As Date?, ByVal serieApertura As Integer, ByVal contoRisconto As String, ByVal contoRateo As String, ByVal sender As frmGeneraPrimaNotaProvvisorie)

    ''' <summary>
    ''' The given date becomes the initial closing date, and the closing series combo is loaded for
    ''' it. The opening fields start empty.
    ''' </summary>
    Public Sub New(ByVal dataChiusura As Date)

        MyBase.New()

        Try

            CreateForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID

            SetForm()
            SetPickers()

            SetData(dataChiusura)

            Form.Freeze(False)

            ' Sends an empty message to the status bar once the form is ready.
            AddOn.StatusBarMsg("")

        Catch ex As Exception

            ServiziLog.LogException(ex)

            ' A COMException with ErrorCode -10 is only logged. Any other exception is also shown
            ' to the user in a message box.
            If Not (TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode = -10) Then
                sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If

        End Try

    End Sub

    Private Sub CreateForm()

        ' imposta il FormCreationParams
        Dim fcp As SAPbouiCOM.FormCreationParams
        fcp = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        fcp.FormType = FORM_TYPE
        fcp.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.GeneraPrimaNotaProvvisorie)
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

        SetUDSAndBind()
        SetControls()
        SetEventFilters()
        AddHandlers()
        SetPickers()
        ' Form.Settings.Enabled = False turns off the form's settings for this dialog.
        Form.Settings.Enabled = False

    End Sub


    ''' <summary>
    ''' Both account fields draw from their own choose-from-list objects, and each returns the
    ''' AcctCode column.
    ''' </summary>
    Private Sub SetPickers()

        txtContoRisconto.ChooseFromListUID = UID_CflContRisconto
        txtContoRisconto.ChooseFromListAlias = "AcctCode"

        txtContoRateo.ChooseFromListUID = UID_CflContRateo
        txtContoRateo.ChooseFromListAlias = "AcctCode"

    End Sub

    Private Sub SetControls()

        txtDataPnChiusura = Form.Items.Item(UID_txtDataPnChiusura).Specific
        cboSeriePnChiusura = Form.Items.Item(UID_cboSeriePnChiusura).Specific
        chkGeneraPnApertura = Form.Items.Item(UID_chkGeneraPnApertura).Specific
        txtDataPnApertura = Form.Items.Item(UID_txtDataPnApertura).Specific
        cboSeriePnApertura = Form.Items.Item(UID_cboSeriePnApertura).Specific
        txtContoRisconto = Form.Items.Item(UID_txtContoRisconto).Specific
        txtContoRateo = Form.Items.Item(UID_txtContoRateo).Specific

    End Sub

    ''' <summary>
    ''' The series combos hold series numbers as text of up to 10 characters, and the account fields
    ''' hold up to 15 characters. The checkbox uses a single character. Writing to these data
    ''' sources, as CaricaComboSerie and the choose-from-list handler do, updates the bound
    ''' controls.
    ''' </summary>
    Private Sub SetUDSAndBind()

        AddOn.AddUDSAndBind(Form, UID_txtDataPnChiusura, "UDS_1", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_cboSeriePnChiusura, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)

        AddOn.AddUDSAndBind(Form, UID_chkGeneraPnApertura, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(Form, UID_txtDataPnApertura, "UDS_4", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(Form, UID_cboSeriePnApertura, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)

        AddOn.AddUDSAndBind(Form, UID_txtContoRisconto, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)
        AddOn.AddUDSAndBind(Form, UID_txtContoRateo, "UDS_7", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 15)

    End Sub


    Private Sub SetEventFilters()

        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)

    End Sub


    Private Sub RemoveFilters()

        AddOn.RemoveEventFilters(FORM_TYPE)

    End Sub

    Private Sub SetData(ByVal dataChiusura As Date)

        txtDataPnChiusura.String = AddOn.DateToString(dataChiusura)
        CaricaComboSerie(cboSeriePnChiusura, dataChiusura)

    End Sub

    ''' <summary>
    ''' The combo is always cleared. When the date has no value, it stays empty. Otherwise a blank
    ''' entry comes first, then the series valid on that date. For example, with default series 15
    ''' and valid series 12 and 15, the combo holds "", 12 and 15, and 15 is selected by writing it
    ''' to the bound data source.
    ''' </summary>
    Private Sub CaricaComboSerie(cboSerie As SAPbouiCOM.ComboBox, dataRiferimento As Date?)

        AddOn.ClearCombo(cboSerie)
        If dataRiferimento.HasValue Then

            ' carica serie default e ciclo for per settarla selected.
            Dim serieDefault = ServiziSeries.GetSerieDefault(SAPbobsCOM.BoObjectTypes.oJournalEntries)
            Dim series = ServiziSeries.GetSeriesValide(SAPbobsCOM.BoObjectTypes.oJournalEntries, dataRiferimento.Value)

            cboSerie.ValidValues.Add("", "")
            For Each ser In series
                cboSerie.ValidValues.Add(ser.Series, ser.Name)

                ' A default of -1 never matches, so no series is preselected in that case.
                If serieDefault <> -1 AndAlso ser.Series = serieDefault Then
                    Form.DataSources.UserDataSources.Item(cboSerie.DataBind.Alias).Value = ser.Series
                End If

            Next
            ' If the default is not among the valid series, the combo is set to the blank entry.
            ' This leaves no selection from an earlier date behind.
            If cboSerie.Selected Is Nothing Then
                Form.DataSources.UserDataSources.Item(cboSerie.DataBind.Alias).Value = ""
            End If
        End If
    End Sub


    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        If _OwnerUID <> "" AndAlso pVal.FormUID = _OwnerUID Then
            Form.Select()
            BubbleEvent = False
        End If

        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction Then

            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID

                        Case UID_cmdOk
                            Manage_cmdOK_Click()

                    End Select
                Case SAPbouiCOM.BoEventTypes.et_VALIDATE
                    ' ItemChanged limits the reload to edits that actually changed the date, so
                    ' the user's series choice is not reset by simply leaving the field.
                    If pVal.ItemChanged Then

                        Select Case pVal.ItemUID
                            Case UID_txtDataPnChiusura
                                CaricaComboSerie(cboSeriePnChiusura, AddOn.StringToNullableDate(txtDataPnChiusura.String))

                            Case UID_txtDataPnApertura
                                CaricaComboSerie(cboSeriePnApertura, AddOn.StringToNullableDate(txtDataPnApertura.String))

                        End Select
                    End If
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
                    RemoveHandlers()

                Case SAPbouiCOM.BoEventTypes.et_CHOOSE_FROM_LIST
                    Dim oCFLEvento As SAPbouiCOM.ChooseFromListEvent
                    oCFLEvento = pVal
                    If pVal.BeforeAction = True Then
                        Exit Sub
                    End If
                    ' SelectedObjects is Nothing when the user closes the list without choosing.
                    ' In that case nothing is written.
                    If oCFLEvento.SelectedObjects Is Nothing Then
                        Exit Sub
                    End If
                    Select Case oCFLEvento.ChooseFromListUID
                        Case UID_CflContRisconto
                            ' Only the first selected row's AcctCode is used. It is written into
                            ' the text field's data source, not set on the control.
                            AddOn.SetUdsValue(Form, UID_txtContoRisconto, oCFLEvento.SelectedObjects.GetValue("AcctCode", 0).ToString)
                        Case UID_CflContRateo
                            AddOn.SetUdsValue(Form, UID_txtContoRateo, oCFLEvento.SelectedObjects.GetValue("AcctCode", 0).ToString)

                    End Select

            End Select

        End If

    End Sub

    Private Sub Manage_cmdOK_Click()

        If ControllaDati() Then
            ' Button 1 is "Si". Any other answer leaves the form open and raises nothing.
            If sboApp.MessageBox("Si conferma l'operazione?", 2, "Si", "No") = 1 Then

                Dim serieApertura As Integer
                ' The opening series stays 0 when none is chosen, for instance when the opening
                ' entry is not requested.
                If cboSeriePnApertura.Selected IsNot Nothing AndAlso cboSeriePnApertura.Selected.Value <> "" Then serieApertura = cboSeriePnApertura.Selected.Value

                ' The closing series is converted from the combo's text. ControllaDati has already
                ' ensured it is non-empty. The opening date goes through StringToNullableDate
                ' because it may be blank when the checkbox is off.
                RaiseEvent OkPremuto(AddOn.StringToDate(txtDataPnChiusura.String), cboSeriePnChiusura.Selected.Value, chkGeneraPnApertura.Checked, AddOn.StringToNullableDate(txtDataPnApertura.String), serieApertura, txtContoRisconto.Value, txtContoRateo.Value, Me)

                Me.Close()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Checks run in order and stop at the first failure. Each failure shows an error and moves
    ''' focus to the offending control. The opening date and series are required only when the
    ''' checkbox is checked. txtContoRisconto must not be blank after trimming, while txtContoRateo
    ''' is not checked and is passed on as it is.
    ''' </summary>
    Private Function ControllaDati() As Boolean

        If txtDataPnChiusura.String = "" Then
            AddOn.StatusBarMsg("Indicare la data della prima nota di chiusura.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtDataPnChiusura.Active = True
            Return False
        ElseIf cboSeriePnChiusura.Selected Is Nothing OrElse cboSeriePnChiusura.Selected.Value = "" Then
            AddOn.StatusBarMsg("Indicare la serie della prima nota di chiusura.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            cboSeriePnChiusura.Active = True
            Return False
        End If

        If chkGeneraPnApertura.Checked Then
            If txtDataPnApertura.String = "" Then
                AddOn.StatusBarMsg("Indicare la data della prima nota di apertura.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                txtDataPnApertura.Active = True
                Return False
            ElseIf cboSeriePnApertura.Selected Is Nothing OrElse cboSeriePnApertura.Selected.Value = "" Then
                AddOn.StatusBarMsg("Indicare la serie della prima nota di apertura.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                cboSeriePnApertura.Active = True
                Return False
            End If
        End If

        If txtContoRisconto.Value.Trim = "" Then
            AddOn.StatusBarMsg("Indicare il conto di risconto.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            txtContoRisconto.Active = True
            Return False
        End If


        Return True

    End Function

    Public Sub Close()
        Form.Close()
    End Sub

End Class
