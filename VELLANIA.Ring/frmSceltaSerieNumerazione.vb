' Lets the user tick numbering series in a grid and returns the ticked series IDs through
' OkPremuto. _SerieSelezionate is the shared state: it is seeded from the caller's list, drives
' the check column each time the grid is drawn, is updated by every single tick and by select or
' deselect all, and is itself the OK result. The full series list is read once in the constructor.
' CaricaGriglia then filters it in memory each time the period combo changes or the only-selected
' checkbox is pressed, so ticks survive filter changes.
Imports VELLANIA.Common
Imports VELLANIA.Common.UI
Imports VELLANIA.Common.BO

Partial Friend Class frmSceltaSerieNumerazione
    Inherits B1BaseUserForm

    Friend Event OkPremuto As OkPremutoEventHandler

#Region "Dichiarazioni"

    Private cboIndicatoreDiPeriodo As SAPbouiCOM.ComboBox
    Private chkSoloSerieSelezionate As SAPbouiCOM.CheckBox
    Private grdSerie As SAPbouiCOM.Grid

    Private Const UID_cmdOK As String = "6"

    Private _SerieSelezionate As IList(Of Integer)
    ''' <summary>
    ''' Read once in the constructor; CaricaGriglia only filters this cached list and does not query
    ''' again.
    ''' </summary>
    Private ElencoCompletoSerie As IList(Of Series)

#End Region

#Region "Form Create"

    Public Sub New(ByVal serieSelezionate As IList(Of Integer))
        _SerieSelezionate = New List(Of Integer)
        ' A new list is filled, so ticking and unticking never change the instance the caller
        ' passed.
        DirectCast(_SerieSelezionate, List(Of Integer)).AddRange(serieSelezionate)

        Try
            ' Modal, so the user must close this form before returning to the calling one.
            Me.CreateForm(FORM_TYPE_SCELTA_SERIE_NUMERAZIONE, My.Resources.SceltaSerieNumerazione, SAPbouiCOM.BoFormModality.fm_Modal)
            Me.Form.Freeze(True)
            SetForm()

            CaricaCombo()

            'Carico elenco completo serie
            ElencoCompletoSerie = Common.Servizi.ServiziSeries.GetAllDocumento()

            ' Selects the empty-key "Tutti i periodi" entry; this only works after CaricaCombo has
            ' added that value.
            cboIndicatoreDiPeriodo.Select(String.Empty, SAPbouiCOM.BoSearchKey.psk_ByValue)

            ' There is no Finally here: the form is unfrozen on success, and in the Catch only
            ' when it exists, because CreateForm itself may have failed.
            Me.Form.Freeze(False)

            AddOn.StatusBarMsg(String.Empty, SAPbouiCOM.BoMessageTime.bmt_Short)

        Catch ex As Exception
            If Me.Form IsNot Nothing Then Me.Form.Freeze(False)
            sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", Me.FormType, ex.ToString))
        End Try
    End Sub

    Private Sub SetForm()
        SetUDSAndBind()

        SetControls()

        SetPickers()

        Me.Form.Settings.Enabled = False
    End Sub

    Private Sub SetPickers()

    End Sub

    Private Sub SetControls()
        cboIndicatoreDiPeriodo = Me.Form.Items.Item(UID_cboIndicatoreDiPeriodo).Specific
        chkSoloSerieSelezionate = Me.Form.Items.Item(UID_chkSoloSerieSelezionate).Specific
        grdSerie = Me.Form.Items.Item(UID_grdSerie).Specific
    End Sub

    Private Sub SetUDSAndBind()
        ' Binding user data sources lets CaricaGriglia read the combo through GetUdsValue; the
        ' combo gets 10 characters and the checkbox 1.
        AddOn.AddUDSAndBind(Me.Form, UID_cboIndicatoreDiPeriodo, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 10)
        AddOn.AddUDSAndBind(Me.Form, UID_chkSoloSerieSelezionate, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

#End Region

#Region "Function&Sub"

    Private Sub CaricaCombo()
        CaricaIndicatorePeriodo()
    End Sub

    Private Sub CaricaIndicatorePeriodo()
        With cboIndicatoreDiPeriodo.ValidValues
            ' The empty key acts as the no-filter choice that CaricaGriglia tests with
            ' IsNullOrWhiteSpace.
            .Add(String.Empty, "Tutti i periodi")
            Dim listaPeriodi = Common.Servizi.ServiziPeriodIndicator.GetAll()
            For Each PeriodIndicator In listaPeriodi
                .Add(PeriodIndicator.Indicator, PeriodIndicator.Indicator)
            Next PeriodIndicator
        End With
    End Sub

    Private Sub CaricaGriglia()
        Me.Form.Freeze(True)

        Try
            Dim b1DataTable As New XmlStructure.B1DataTableStructure.DataTable()
            b1DataTable.Uid = grdSerie.DataTable.UniqueID

            Dim filtroIndicatoreDiPeriodo = Me.GetUdsValue(UID_cboIndicatoreDiPeriodo)
            Dim serie As IList(Of Series)

            ' The checkbox wins over the combo. A blank indicator shows all series, and any other
            ' value needs an exact PeriodIndicator match; for example, "P1" with the box unchecked
            ' shows only series whose indicator is "P1".
            If chkSoloSerieSelezionate.Checked Then
                serie = ElencoCompletoSerie.Where(Function(s) _SerieSelezionate.Contains(s.Series)).ToList()
            ElseIf String.IsNullOrWhiteSpace(filtroIndicatoreDiPeriodo) Then
                serie = ElencoCompletoSerie
            Else
                serie = ElencoCompletoSerie.Where(Function(s) s.PeriodIndicator = filtroIndicatoreDiPeriodo).ToList()
            End If

            For Each serieRecord In serie

                Dim b1Row As New XmlStructure.B1DataTableStructure.Row()

                ' The tick is taken from list membership, so a series selected under one filter
                ' still shows "Y" when another filter redraws it.
                b1Row.AddCell(UID_ColSel, If(_SerieSelezionate.Contains(serieRecord.Series), "Y", "N"))
                b1Row.AddCell(UID_ColIdSerie, serieRecord.Series)
                b1Row.AddCell(UID_ColNomeSerie, serieRecord.Name)
                b1Row.AddCell(UID_ColIndicatorePeriodo, serieRecord.PeriodIndicator)

                b1DataTable.Rows.Add(b1Row)
            Next

            grdSerie.DataTable.LoadSerializedXML(SAPbouiCOM.BoDataTableXmlSelect.dxs_DataOnly, b1DataTable.Serialize)
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

#End Region

    Private Sub SetColumnsWidth()
        ' Runs on each resize; the ID column is hidden but kept in the data table because
        ' _SelColChecked reads the series ID from it.
        grdSerie.Columns.Item(UID_ColSel).Width = 27
        grdSerie.Columns.Item(UID_ColIdSerie).Visible = False
    End Sub


#Region "Form Events"


    Private Sub frmSceltaSerieNumerazione_AfterItemAction(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent) Handles Me.AfterItemAction
        Select Case pVal.EventType

            Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED

                Select Case pVal.ItemUID
                    Case UID_grdSerie
                        ' Row > -1 skips header clicks; because this runs after the action, the
                        ' cell already holds the new "Y" or "N".
                        If pVal.ColUID = UID_ColSel AndAlso pVal.Row > -1 Then
                            SelColChecked(grdSerie.DataTable.GetValue(UID_ColSel, pVal.Row).ToString() = "Y", pVal.Row)
                        End If
                    Case UID_chkSoloSerieSelezionate
                        Manage_chkSoloSerieSelezionate_ItemPressed()
                    Case UID_cmdSelezionaTutto
                        Manage_cmdSelezionaTutto_Click()
                    Case UID_cmdDeselezionaTutto
                        Manage_cmdDeselezionaTutto_Click()
                    Case UID_cmdOK
                        Manage_cmdOK_Click()
                End Select

            Case SAPbouiCOM.BoEventTypes.et_COMBO_SELECT
                Select Case pVal.ItemUID
                    Case UID_cboIndicatoreDiPeriodo
                        Manage_ComboIndicatorePeriodo_Select()
                End Select

            Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                SetColumnsWidth()

        End Select
    End Sub


#Region "Manage Click"

    Private Sub Manage_ComboIndicatorePeriodo_Select()
        CaricaGriglia()
    End Sub

    Private Sub Manage_chkSoloSerieSelezionate_ItemPressed()
        Try
            ' Focus moves to another item before the combo is enabled or disabled; the combo is
            ' disabled while the box is checked because CaricaGriglia then ignores its value.
            Me.Form.ActiveItem = UID_txtFocus
            cboIndicatoreDiPeriodo.Item.Enabled = Not chkSoloSerieSelezionate.Checked
            CaricaGriglia()
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    Private Sub Manage_cmdSelezionaTutto_Click()
        SelezionaTutto(True)
    End Sub

    Private Sub Manage_cmdDeselezionaTutto_Click()
        SelezionaTutto(False)
    End Sub

    Private Sub SelezionaTutto(ByVal sel As Boolean)
        ' On an empty grid, nothing happens and no status message is shown.
        If grdSerie.Rows.Count = 0 Then Exit Sub
        AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        Me.Form.Freeze(True)
        Try
            Dim dt As SAPbouiCOM.DataTable = grdSerie.DataTable
            For i As Integer = 0 To dt.Rows.Count - 1
                ' Only rows in the current filtered grid are changed; series hidden by the filter
                ' keep their selection state in _SerieSelezionate.
                dt.SetValue(UID_ColSel, i, If(sel, "Y", "N"))
                _SelColChecked(dt, sel, i)
            Next
            AddOn.StatusBarMsg("Operazione terminata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        Catch ex As Exception
            AddOn.StatusBarMsg(String.Empty, SAPbouiCOM.BoMessageTime.bmt_Short)
            Throw
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

    Private Sub SelColChecked(ByVal checked As Boolean, ByVal row As Integer)
        Me.Form.Freeze(True)
        Try
            Dim dt As SAPbouiCOM.DataTable = grdSerie.DataTable
            _SelColChecked(dt, checked, row)
        Catch ex As Exception
            AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Common.Servizi.ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        Finally
            Me.Form.Freeze(False)
        End Try
    End Sub

    Private Sub _SelColChecked(ByVal dt As SAPbouiCOM.DataTable, ByVal checked As Boolean, ByVal row As Integer)
        ' Adding checks for the ID first, so the list holds no duplicates; Remove on an ID that is
        ' not in the list changes nothing.
        Dim idSerie As Integer = dt.GetValue(UID_ColIdSerie, row)
        If checked Then
            If Not _SerieSelezionate.Contains(idSerie) Then
                _SerieSelezionate.Add(idSerie)
            End If
        Else
            _SerieSelezionate.Remove(idSerie)
        End If
    End Sub

    ''' <summary>
    ''' No rebuild is needed, since the list was kept up to date on every tick; the form closes
    ''' after the event handlers return.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()
        RaiseEvent OkPremuto(_SerieSelezionate, Me)
        Me.Close()
    End Sub

#End Region

#End Region

End Class
