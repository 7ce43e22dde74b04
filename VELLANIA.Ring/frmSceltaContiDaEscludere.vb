' Lets the user build a list of chart-of-accounts codes to exclude, starting from the codes the
' caller passes in, and returns the final list through OkPremuto. The constructor copies the
' incoming codes, creates the form and fills the grid with those accounts, sorted by account name.
' The add button opens a choose-from-list of postable accounts and merges the chosen ones into the
' grid's current rows, skipping codes already present. The clear button empties the grid. OK
' rebuilds the private list from the grid's code column, raises the event and closes the form, so
' the grid is the single source of the result.
Imports VELLANIA.Common
Imports VELLANIA.Common.UI
Imports VELLANIA.Common.BO

Partial Friend Class frmSceltaContiDaEscludere
    Inherits B1BaseUserForm

    ''' <summary>
    ''' Raised only from Manage_cmdOK_Click, with the rebuilt code list and this form as arguments.
    ''' </summary>
    Friend Event OkPremuto As OkPremutoEventHandler

#Region "Dichiarazioni"

    Private grdConti As SAPbouiCOM.Grid

    Private Const UID_cmdOK As String = "6"

    ''' <summary>
    ''' Holds the caller's codes until OK, when it is cleared and refilled from the grid; between
    ''' those points it is only used to seed the first grid load.
    ''' </summary>
    Private _ContiSelezionati As IList(Of String)

#End Region

#Region "Form Create"

    Public Sub New(ByVal contiSelezionati As IList(Of String))
        ' A new list is filled, so the Clear in Manage_cmdOK_Click never empties the list instance
        ' the caller passed; a Nothing argument makes AddRange throw before the form is created.
        _ContiSelezionati = New List(Of String)
        DirectCast(_ContiSelezionati, List(Of String)).AddRange(contiSelezionati)

        Try
            ' The form is created non-modal, so the user can still work with other windows while
            ' it is open.
            Me.CreateForm(FORM_TYPE_SCELTA_CONTI_DA_ESCLUDERE, My.Resources.SceltaContiDaEscludere, SAPbouiCOM.BoFormModality.fm_None)
            ' The form stays frozen while controls are bound and the grid is loaded; the Finally
            ' unfreezes it even when a step fails, and failures are shown in a message box instead
            ' of leaving the constructor.
            Me.Form.Freeze(True)
            SetForm()

            CaricaContiSelezionati()

            AddOn.StatusBarMsg(String.Empty, SAPbouiCOM.BoMessageTime.bmt_Short)

        Catch ex As Exception
            sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", Me.FormType, ex.ToString))
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

    Private Sub SetForm()
        SetUDSAndBind()

        SetControls()

        SetPickers()

        ' The menu entries are switched by their IDs before form settings are disabled.
        Me.Form.EnableMenu("1282", False)
        Me.Form.EnableMenu("1281", False)
        Me.Form.EnableMenu("4870", False)
        Me.Form.EnableMenu("1293", True)

        Me.Form.Settings.Enabled = False
    End Sub

    Private Sub SetPickers()

    End Sub

    Private Sub SetControls()
        ' Must run before CaricaContiSelezionati and every handler that uses it, since grdConti
        ' stays Nothing until this assignment.
        grdConti = Me.Form.Items.Item(UID_grdConti).Specific
    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    Private Sub CaricaContiSelezionati()
        ' With no incoming codes no query runs and the grid keeps whatever rows the form resource
        ' defines.
        If _ContiSelezionati.Any Then
            Try
                Dim query As New Query.ChartOfAccountsQuery()
                For Each conto As String In _ContiSelezionati
                    query.ListaCodiciConto.Add(conto)
                Next
                query.OrdinaPerNomeConto = True

                ' All requested accounts come back in one ChartOfAccounts object; its Browser
                ' moves through the records while Code and Name read the current one.
                Dim chartOfAccounts As SAPbobsCOM.ChartOfAccounts = Common.Servizi.ServiziChartOfAccounts.EseguiQuery(query)
                Dim b1DataTable As New XmlStructure.B1DataTableStructure.DataTable()
                b1DataTable.Uid = grdConti.DataTable.UniqueID

                If (chartOfAccounts.Browser.RecordCount > 0) Then
                    ' Each pass reads the current record and then moves on; for example, three
                    ' matching codes give passes 1 to 3 and three grid rows in name order.
                    For contoAttuale As Integer = 1 To chartOfAccounts.Browser.RecordCount
                        Dim b1Row As New XmlStructure.B1DataTableStructure.Row()

                        b1Row.AddCell(UID_ColCodiceConto, chartOfAccounts.Code)
                        b1Row.AddCell(UID_ColNomeConto, chartOfAccounts.Name)

                        b1DataTable.Rows.Add(b1Row)

                        chartOfAccounts.Browser.MoveNext()
                    Next
                End If

                ' dxs_DataOnly loads rows only, keeping the column layout defined on the form, and
                ' replaces the grid's data with the built rows.
                grdConti.DataTable.LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly, b1DataTable.Serialize)

            Catch ex As Exception
                UiUtils.ShowAndLogGeneralException(ex)
            End Try
        End If
    End Sub

    Private Sub SetColumnsWidth()
    End Sub


#End Region

#Region "Form Events"


    ''' <summary>
    ''' Grid presses are ignored here; only the three buttons and resize are acted on, and
    ''' SetColumnsWidth is empty on this form.
    ''' </summary>
    Private Sub frmSceltaSerieNumerazione_AfterItemAction(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent) Handles Me.AfterItemAction
        Select Case pVal.EventType

            Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                Select Case pVal.ItemUID
                    Case UID_grdConti

                    Case UID_cmdAggiungiConti
                        Manage_cmdAggiungiConti_Click()
                    Case UID_cmdCancellaTutto
                        Manage_cmdCancellaTutto_Click()
                    Case UID_cmdOK
                        Manage_cmdOK_Click()
                End Select

            Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                SetColumnsWidth()

        End Select
    End Sub


#Region "Manage Click"

    ''' <summary>
    ''' The handlers stay attached until the choose-from-list window closes, when
    ''' CflFormClosesHandler detaches all three. An exception is rethrown after the status message
    ''' is cleared.
    ''' </summary>
    Private Sub Manage_cmdAggiungiConti_Click()
        AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        Me.Form.Freeze(True)

        Try
            Dim helper As New ChooseFromListHelper(SAPbobsCOM.BoObjectTypes.oChartOfAccounts, True)
            AddHandler helper.GetConditions, AddressOf GetConditionsHandler
            AddHandler helper.SelezioneEffettuata, AddressOf SelezioneEffettuataHandler
            AddHandler helper.CflFormClosed, AddressOf CflFormClosesHandler
            helper.Show()

            AddOn.StatusBarMsg(String.Empty, SAPbouiCOM.BoMessageTime.bmt_Short)
        Catch ex As Exception
            AddOn.StatusBarMsg(String.Empty, SAPbouiCOM.BoMessageTime.bmt_Short)
            Throw
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one condition so the choose-from-list shows only accounts whose Postable field equals
    ''' "Y".
    ''' </summary>
    Private Sub GetConditionsHandler(cfl As SAPbouiCOM.ChooseFromList)
        Dim conditions As SAPbouiCOM.Conditions = cfl.GetConditions()
        Dim condition As SAPbouiCOM.Condition

        condition = conditions.Add()
        condition.Alias = "Postable"
        condition.Operation = SAPbouiCOM.BoConditionOperation.co_EQUAL
        condition.CondVal = "Y"

        cfl.SetConditions(conditions)
    End Sub

    Private Sub SelezioneEffettuataHandler(cflEvent As SAPbouiCOM.ChooseFromListEvent)
        Try
            ' An empty selection leaves the grid untouched.
            If cflEvent.SelectedObjects.Rows.Count > 0 Then
                ' Existing grid rows are copied into a .NET table only to check codes; for
                ' example, with 1000 and 2000 in the grid and 2000 and 3000 selected, only 3000 is
                ' appended.
                Dim currentB1DataTable = Common.Servizi.ServiziDataTable.GetDotNetDataTable(grdConti.DataTable)
                Dim newB1DataTable As New XmlStructure.B1DataTableStructure.DataTable()
                newB1DataTable.Uid = grdConti.DataTable.UniqueID
                Dim sapDataTable As SAPbouiCOM.DataTable = cflEvent.SelectedObjects
                For rowIdx As Integer = 0 To sapDataTable.Rows.Count - 1
                    Dim codiceConto = CType(sapDataTable.GetValue(UID_ColCodiceConto, rowIdx), String)
                    If Not currentB1DataTable.Rows.Any(Function(r) r.GetCell(UID_ColCodiceConto).Value = codiceConto) Then
                        Dim newB1Row As New XmlStructure.B1DataTableStructure.Row()
                        newB1Row.AddCell(UID_ColCodiceConto, codiceConto)
                        newB1Row.AddCell(UID_ColNomeConto, sapDataTable.GetValue(UID_ColNomeConto, rowIdx))

                        newB1DataTable.Rows.Add(newB1Row)
                    End If
                Next
                ' The current rows are serialized, the new rows are appended to that XML and the
                ' result is reloaded, so earlier rows are kept.
                Dim xml As String = grdConti.DataTable.SerializeAsXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly)
                Dim xmlToAppend As String = newB1DataTable.SerializeAppendTo(xml)
                grdConti.DataTable.LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly, xmlToAppend)
            End If

        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Detaches this form from the helper so a closed choose-from-list no longer calls back into
    ''' it.
    ''' </summary>
    Private Sub CflFormClosesHandler(istanza As ChooseFromListHelper)
        RemoveHandler istanza.GetConditions, AddressOf GetConditionsHandler
        RemoveHandler istanza.SelezioneEffettuata, AddressOf SelezioneEffettuataHandler
        RemoveHandler istanza.CflFormClosed, AddressOf CflFormClosesHandler
    End Sub

    Private Sub Manage_cmdCancellaTutto_Click()
        EliminaTutto()
    End Sub

    Private Sub EliminaTutto()
        ' On an empty grid, nothing happens and no status message is shown.
        If grdConti.Rows.Count = 0 Then Exit Sub
        AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        Me.Form.Freeze(True)
        Try
            grdConti.DataTable.Rows.Clear()
            AddOn.StatusBarMsg("Operazione terminata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

    Private Sub Manage_cmdOK_Click()
        AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        Try
            ' The list is rebuilt in grid row order, so it holds exactly the codes shown at the
            ' moment of the press.
            _ContiSelezionati.Clear()
            With grdConti.DataTable
                For rowIdx As Integer = 0 To .Rows.Count - 1
                    _ContiSelezionati.Add(.GetValue(UID_ColCodiceConto, rowIdx))
                Next
            End With

            RaiseEvent OkPremuto(_ContiSelezionati, Me)

            AddOn.StatusBarMsg(String.Empty, SAPbouiCOM.BoMessageTime.bmt_Short)

            ' Closing happens only after the event handlers return; an exception before this point
            ' leaves the form open.
            Me.Close()
        Catch ex As Exception
            UiUtils.ShowAndLogGeneralException(ex)
        End Try
    End Sub

#End Region

#End Region

End Class
