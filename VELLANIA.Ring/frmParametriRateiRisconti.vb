' Parameter tab for accruals and deferrals, with four checkboxes, a maximum number of journal
' entry lines and a text pattern for the remarks. On construction the controls are fetched from
' the form built from XmlData, and each is bound to its own user data source. SetData then fills
' those sources from Params.RateiRisconti, turning booleans into Y or N. UpdateParams writes the
' controls back into the same Params object. Nothing in this class saves that object, so the
' caller decides when the edited values are kept.
Imports VELLANIA.Common
Imports SAPbouiCOM

Friend NotInheritable Class frmParametriRateiRisconti
    Inherits frmParametriSchedaBase

    '    Rateo e risconto
    'Crea registrazioni distinte per movimenti attivi e passivi
    'Numero massimo linee prima nota
    'Pattern dicitura testata
    'Consenti creazione documento rateo / risconto inserendo solo il periodo di competenza senza flag rateo risconto
    'Blocca creazione documento rateo / risconto se non è presente l’informazione relativa al periodo di competenza o al tipo (rateo / risconto)
    'Valorizza su ogni riga del documento di rateo risconto le distribuzioni per CDC e dimensioni

    Private Const UID_chkCreaRegistrazioniDistinte As String = "chkAttPass"
    ''' <summary>
    ''' Each UID must exist in the ParametriRateiRisconti form XML, otherwise SetControls cannot
    ''' find the item when it looks it up by that key.
    ''' </summary>
    Private Const UID_txtNumeroMassimoLineePrimaNota As String = "txtMaxLine"
    Private Const UID_txtPatternDicituraOsservazioni As String = "txtPatOss"
    Private Const UID_chkConsentiPeriodoCompetenzaSenzaFlagRateo As String = "chkCoPeNoR"
    Private Const UID_chkBloccaCreazioneDocSenzaInfo As String = "chkBLCRS"
    Private Const UID_chkValorizzaRegoleRigaRateoRisconto As String = "chkVRddRR"

    Private chkCreaRegistrazioniDistinte As CheckBox
    Private txtNumeroMassimoLineePrimaNota As EditText
    Private txtPatternDicituraOsservazioni As EditText
    Private chkConsentiPeriodoCompetenzaSenzaFlagRateo As CheckBox
    Private chkBloccaCreazioneDocSenzaInfo As CheckBox
    Private chkValorizzaRegoleRigaRateoRisconto As CheckBox

    Public Sub New(params As BO.Parametri)
        MyBase.New(params)
        SetForm()
    End Sub

    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            Return String.Format("{0}_ParametriRateiRisconti", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriRateiRisconti
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: SetControls assigns the control fields that SetData uses, and
    ''' SetUDSAndBind creates the data sources that SetData writes into.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        CaricaCombo()
        SetData(Params)
    End Sub

    Private Sub SetControls()
        With MyBase.FormObject
            chkCreaRegistrazioniDistinte = .Items.Item(UID_chkCreaRegistrazioniDistinte).Specific
            txtNumeroMassimoLineePrimaNota = .Items.Item(UID_txtNumeroMassimoLineePrimaNota).Specific
            txtPatternDicituraOsservazioni = .Items.Item(UID_txtPatternDicituraOsservazioni).Specific
            chkConsentiPeriodoCompetenzaSenzaFlagRateo = .Items.Item(UID_chkConsentiPeriodoCompetenzaSenzaFlagRateo).Specific
            chkBloccaCreazioneDocSenzaInfo = .Items.Item(UID_chkBloccaCreazioneDocSenzaInfo).Specific
            chkValorizzaRegoleRigaRateoRisconto = .Items.Item(UID_chkValorizzaRegoleRigaRateoRisconto).Specific
        End With
    End Sub

    Private Sub SetUDSAndBind()
        Dim form = MyBase.FormObject
        AddOn.AddUDSAndBind(form, UID_chkCreaRegistrazioniDistinte, "UDS_1", BoDataType.dt_SHORT_TEXT, 1)
        ' The line count is bound to a numeric data source, unlike the Y/N text sources of the
        ' checkboxes, so the edit box holds a number rather than free text.
        AddOn.AddUDSAndBind(form, UID_txtNumeroMassimoLineePrimaNota, "UDS_2", BoDataType.dt_SHORT_NUMBER)
        ' The remarks pattern is limited to 100 characters by the length of its data source.
        AddOn.AddUDSAndBind(form, UID_txtPatternDicituraOsservazioni, "UDS_3", BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(form, UID_chkConsentiPeriodoCompetenzaSenzaFlagRateo, "UDS_4", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(form, UID_chkBloccaCreazioneDocSenzaInfo, "UDS_5", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(form, UID_chkValorizzaRegoleRigaRateoRisconto, "UDS_6", BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub CaricaCombo()

    End Sub

    ''' <summary>
    ''' Checkboxes are fed Y or N from each boolean; for example, BloccaCreazioneDocSenzaInfo = True
    ''' puts Y into the source bound to chkBLCRS. Any exception is logged and shown in a message box
    ''' instead of propagating. The constructor therefore still completes, and the tab may open with
    ''' some fields left at their defaults.
    ''' </summary>
    Private Sub SetData(p As BO.Parametri)
        Try
            Dim uds = MyBase.FormObject.DataSources.UserDataSources
            AddOn.SetUdsValue(uds, chkCreaRegistrazioniDistinte, If(p.RateiRisconti.CreaRegistrazioniDistinteAttiviPassivi, "Y", "N"))
            AddOn.SetUdsValue(uds, txtNumeroMassimoLineePrimaNota, p.RateiRisconti.NumeroMassimoLineePrimaNota)
            AddOn.SetUdsValue(uds, txtPatternDicituraOsservazioni, p.RateiRisconti.PatternDicituraOsservazioni)
            AddOn.SetUdsValue(uds, chkConsentiPeriodoCompetenzaSenzaFlagRateo, If(p.RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo, "Y", "N"))
            AddOn.SetUdsValue(uds, chkBloccaCreazioneDocSenzaInfo, If(p.RateiRisconti.BloccaCreazioneDocSenzaInfo, "Y", "N"))
            AddOn.SetUdsValue(uds, chkValorizzaRegoleRigaRateoRisconto, If(p.RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto, "Y", "N"))
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every control back into Params.RateiRisconti. The line count and the pattern come
    ''' from the edit boxes' Value text and are converted on assignment to the property types.
    ''' </summary>
    Public Overrides Sub UpdateParams()
        With Params
            .RateiRisconti.CreaRegistrazioniDistinteAttiviPassivi = chkCreaRegistrazioniDistinte.Checked
            .RateiRisconti.NumeroMassimoLineePrimaNota = txtNumeroMassimoLineePrimaNota.Value
            .RateiRisconti.PatternDicituraOsservazioni = txtPatternDicituraOsservazioni.Value
            .RateiRisconti.ConsentiPeriodoCompetenzaSenzaFlagRateo = chkConsentiPeriodoCompetenzaSenzaFlagRateo.Checked
            .RateiRisconti.BloccaCreazioneDocSenzaInfo = chkBloccaCreazioneDocSenzaInfo.Checked
            .RateiRisconti.ValorizzaRegoleDistribuzioneSullaRigaRateoRisconto = chkValorizzaRegoleRigaRateoRisconto.Checked
        End With
    End Sub

End Class
