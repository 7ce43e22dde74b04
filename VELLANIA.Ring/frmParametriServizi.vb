' Parameter tab for services, holding three kinds of setting. One is whether purchase invoice
' payments read the payment block from the business partner. Another is whether a compensation
' journal entry is created for purchase accounts, and the last is the journal entry series used
' for the previous and current period. Construction locates the controls, enables the compensation
' options only when the B1 parameters use the purchase accounts posting system, binds each control
' to a user data source and loads the valid journal entry series into both combos. It then fills
' the sources from Params.Servizi, and UpdateParams copies the controls back, encoding an empty
' combo as series 0.
Imports VELLANIA.Common
Imports SAPbouiCOM

Friend NotInheritable Class frmParametriServizi
    Inherits frmParametriSchedaBase

    Private Const UID_chkBloccoPagamentiFattureAcquistoDaBP As String = "chkBLPGFA"
    Private Const UID_chkCreaPrimaNotaCompensazioneContiAcquisti As String = "chkSECPNCA"
    Private Const UID_cboSerie1 As String = "cboSerie1"
    Private Const UID_cboSerie2 As String = "cboSerie2"

    Private chkBloccoPagamentiFattureAcquistoDaBP As CheckBox
    Private chkCreaPrimaNotaCompensazioneContiAcquisti As CheckBox
    Private cboSerie1 As ComboBox
    Private cboSerie2 As ComboBox

    Public Sub New(params As BO.Parametri)
        MyBase.New(params)
        SetForm()
    End Sub

    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            Return String.Format("{0}_ParametriServizi", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriServizi
        End Get
    End Property

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        CaricaCombo()
        SetData(Params)
    End Sub

    Private Sub SetControls()
        With MyBase.FormObject
            chkBloccoPagamentiFattureAcquistoDaBP = .Items.Item(UID_chkBloccoPagamentiFattureAcquistoDaBP).Specific
            chkCreaPrimaNotaCompensazioneContiAcquisti = .Items.Item(UID_chkCreaPrimaNotaCompensazioneContiAcquisti).Specific

            cboSerie1 = .Items.Item(UID_cboSerie1).Specific
            cboSerie2 = .Items.Item(UID_cboSerie2).Specific

            ' This method leaves the blocking checkbox as the form XML sets it; only the
            ' compensation flag and both series combos follow this setting.
            .Items.Item(UID_chkCreaPrimaNotaCompensazioneContiAcquisti).Enabled = Context.B1Params.UtilizzareSistemaRegistrazioneContiAcquisti
            .Items.Item(UID_cboSerie1).Enabled = Context.B1Params.UtilizzareSistemaRegistrazioneContiAcquisti
            .Items.Item(UID_cboSerie2).Enabled = Context.B1Params.UtilizzareSistemaRegistrazioneContiAcquisti
        End With
    End Sub

    Private Sub SetUDSAndBind()
        Dim form = MyBase.FormObject
        AddOn.AddUDSAndBind(form, UID_chkBloccoPagamentiFattureAcquistoDaBP, "UDS_1", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(form, UID_chkCreaPrimaNotaCompensazioneContiAcquisti, "UDS_2", BoDataType.dt_SHORT_TEXT, 1)
        ' Ten characters hold the series number as text, the same form as the combo's valid
        ' values.
        AddOn.AddUDSAndBind(form, UID_cboSerie1, "UDS_3", BoDataType.dt_SHORT_TEXT, 10)
        AddOn.AddUDSAndBind(form, UID_cboSerie2, "UDS_4", BoDataType.dt_SHORT_TEXT, 10)
    End Sub

    Private Sub CaricaCombo()
        ' This needs cboSerie1 and cboSerie2 from SetControls. Both combos get the same list, with
        ' the series number as value and the series name as description, so a stored number maps
        ' back to its entry.
        Dim series = Common.Servizi.ServiziSeries.GetSeriesValide(CStr(SAPbobsCOM.BoObjectTypes.oJournalEntries))
        For Each serie In series
            cboSerie1.ValidValues.Add(serie.Series.ToString, serie.Name)
            cboSerie2.ValidValues.Add(serie.Series.ToString, serie.Name)
        Next
    End Sub

    Private Sub SetData(p As BO.Parametri)
        Try
            With MyBase.FormObject.DataSources.UserDataSources
                .Item(chkBloccoPagamentiFattureAcquistoDaBP.DataBind.Alias).ValueEx = IIf(p.Servizi.LeggiBloccoPagamentoDaBpInFattureAcquisto, "Y", "N").ToString
                .Item(chkCreaPrimaNotaCompensazioneContiAcquisti.DataBind.Alias).ValueEx = IIf(p.Servizi.CreaPrimaNotaCompensazioneContiAcquisti, "Y", "N").ToString
                ' Zero means no series was chosen, so the source is left untouched and the combo
                ' stays empty. For example, a stored 15 is written as 15 and selects the entry
                ' whose value is 15.
                If p.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente > 0 Then .Item(cboSerie1.DataBind.Alias).ValueEx = p.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente
                If p.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente > 0 Then .Item(cboSerie2.DataBind.Alias).ValueEx = p.Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente
            End With
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub


    Public Overrides Sub UpdateParams()
        With Params
            .Servizi.LeggiBloccoPagamentoDaBpInFattureAcquisto = chkBloccoPagamentiFattureAcquistoDaBP.Checked
            .Servizi.CreaPrimaNotaCompensazioneContiAcquisti = chkCreaPrimaNotaCompensazioneContiAcquisti.Checked
            ' When nothing is selected, 0 is stored, which matches the check in SetData. A
            ' selection's Value is the series number as text and is converted to the numeric
            ' property.
            If cboSerie1.Selected Is Nothing Then
                .Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente = 0
            Else
                .Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoPrecedente = cboSerie1.Selected.Value
            End If
            If cboSerie2.Selected Is Nothing Then
                .Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente = 0
            Else
                .Servizi.PrimaNotaCompensazioneContiAcquistiSeriePeriodoCorrente = cboSerie2.Selected.Value
            End If
        End With
    End Sub

End Class
