' Runs the control-parameters tab of the parameters window, moving values between its twelve items
' and the Controlli part of a BO.Parametri object. The constructor calls SetForm, which looks up
' the items, binds each one to its own user data source, and then fills those sources from the
' parameters. UpdateParams works the other way and reads the controls back into Me.Params. Flags
' are stored as Y/N, dates as yyyyMMdd text and numbers as text. An empty date field means the
' date is Nothing.
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.DAL

Friend NotInheritable Class frmParametriControlli
    Inherits frmParametriSchedaBase

    ''' <summary>
    ''' These item UIDs are the ones defined in the form layout returned by XmlData. SetControls,
    ''' SetUDSAndBind and SetUdsValue all look up items by these strings, so each must match an item
    ''' in that layout.
    ''' </summary>
    Private Const UID_chkBloccaPrimaNotaPerGruppoSerie As String = "chkCOPNSRG"
    Private Const UID_txtGruppoSeriePrimaNota As String = "txtCOPNGRU"
    Private Const UID_chkBloccaFattAcqDataPrecedente As String = "chkCOFTACD"
    Private Const UID_chkBloccaFattAcqNumAtCard As String = "chkCOFTACR"
    Private Const UID_chkAbilitaRangeDateDocAcq As String = "chkCOACQRN"
    Private Const UID_txtDataAcqInizio As String = "txtCOACQD1"
    Private Const UID_txtDataAcqFine As String = "txtCOACQD2"
    Private Const UID_chkAbilitaRangeDateDocVen As String = "chkCOVENRN"
    Private Const UID_txtDataVenInizio As String = "txtCOVEND1"
    Private Const UID_txtDataVenFine As String = "txtCOVEND2"
    Private Const UID_txtLimiteFuturoGG As String = "txtCOLIMGG"
    Private Const UID_chkBloccaSeSuperoPlafondDI As String = "chkCOBLFTD"

    ''' <summary>
    ''' These fields hold the typed Specific objects resolved in SetControls. SetData reads their
    ''' DataBind.Alias, and UpdateParams reads their current values.
    ''' </summary>
    Private chkBloccaPrimaNotaPerGruppoSerie As SAPbouiCOM.CheckBox
    Private txtGruppoSeriePrimaNota As SAPbouiCOM.EditText
    Private chkBloccaFattAcqDataPrecedente As SAPbouiCOM.CheckBox
    Private chkBloccaFattAcqNumAtCard As SAPbouiCOM.CheckBox
    Private chkAbilitaRangeDateDocAcq As SAPbouiCOM.CheckBox
    Private txtDataAcqInizio As SAPbouiCOM.EditText
    Private txtDataAcqFine As SAPbouiCOM.EditText
    Private chkAbilitaRangeDateDocVen As SAPbouiCOM.CheckBox
    Private txtDataVenInizio As SAPbouiCOM.EditText
    Private txtDataVenFine As SAPbouiCOM.EditText
    Private txtLimiteFuturoGG As SAPbouiCOM.EditText
    Private chkBloccaSeSuperoPlafondDI As SAPbouiCOM.CheckBox

    Public Sub New(params As BO.Parametri)
        MyBase.New(params)
        SetForm()
    End Sub

    ''' <summary>
    ''' With the fixed prefix this gives "BRABENEX_ParametriControlli".
    ''' </summary>
    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            Return String.Format("{0}_ParametriControlli", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriControlli
        End Get
    End Property

    ''' <summary>
    ''' The order matters: SetData writes through each control's DataBind.Alias, and that alias only
    ''' exists after SetControls has resolved the controls and SetUDSAndBind has bound them.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetData(Me.Params)
    End Sub

    Private Sub SetControls()
        With Me.FormObject
            chkBloccaPrimaNotaPerGruppoSerie = .Items.Item(UID_chkBloccaPrimaNotaPerGruppoSerie).Specific
            txtGruppoSeriePrimaNota = .Items.Item(UID_txtGruppoSeriePrimaNota).Specific
            chkBloccaFattAcqDataPrecedente = .Items.Item(UID_chkBloccaFattAcqDataPrecedente).Specific
            chkBloccaFattAcqNumAtCard = .Items.Item(UID_chkBloccaFattAcqNumAtCard).Specific
            chkAbilitaRangeDateDocAcq = .Items.Item(UID_chkAbilitaRangeDateDocAcq).Specific
            txtDataAcqInizio = .Items.Item(UID_txtDataAcqInizio).Specific
            txtDataAcqFine = .Items.Item(UID_txtDataAcqFine).Specific
            chkAbilitaRangeDateDocVen = .Items.Item(UID_chkAbilitaRangeDateDocVen).Specific
            txtDataVenInizio = .Items.Item(UID_txtDataVenInizio).Specific
            txtDataVenFine = .Items.Item(UID_txtDataVenFine).Specific
            txtLimiteFuturoGG = .Items.Item(UID_txtLimiteFuturoGG).Specific
            chkBloccaSeSuperoPlafondDI = .Items.Item(UID_chkBloccaSeSuperoPlafondDI).Specific
        End With
    End Sub

    ''' <summary>
    ''' Each item gets its own user data source, UDS_1 to UDS_12, on this form. Checkbox sources are
    ''' one-character text so they can hold "Y" or "N". The date fields use dt_DATE, and the two
    ''' numeric fields use short numbers.
    ''' </summary>
    Private Sub SetUDSAndBind()
        Dim oForm As SAPbouiCOM.Form = Me.FormObject
        AddOn.AddUDSAndBind(oForm, UID_chkBloccaPrimaNotaPerGruppoSerie, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_txtGruppoSeriePrimaNota, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)
        AddOn.AddUDSAndBind(oForm, UID_chkBloccaFattAcqDataPrecedente, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_chkBloccaFattAcqNumAtCard, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_chkAbilitaRangeDateDocAcq, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_txtDataAcqInizio, "UDS_6", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(oForm, UID_txtDataAcqFine, "UDS_7", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(oForm, UID_chkAbilitaRangeDateDocVen, "UDS_8", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_txtDataVenInizio, "UDS_9", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(oForm, UID_txtDataVenFine, "UDS_10", SAPbouiCOM.BoDataType.dt_DATE)
        AddOn.AddUDSAndBind(oForm, UID_txtLimiteFuturoGG, "UDS_11", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)
        AddOn.AddUDSAndBind(oForm, UID_chkBloccaSeSuperoPlafondDI, "UDS_12", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub SetData(ByVal p As BO.Parametri)

        Try

            Dim oForm As SAPbouiCOM.Form = Me.FormObject
            With oForm.DataSources.UserDataSources
                ' IIf returns Object, so ToString turns the chosen "Y" or "N" back into the string
                ' that ValueEx expects. For example, True becomes "Y".
                .Item(Me.chkBloccaPrimaNotaPerGruppoSerie.DataBind.Alias).ValueEx = IIf(p.Controlli.BloccaPrimaNotaPerGruppoSerie, "Y", "N").ToString
                ' The short-number group is written as its text form. For example, 3 becomes "3".
                .Item(Me.txtGruppoSeriePrimaNota.DataBind.Alias).ValueEx = p.Controlli.GruppoSeriePrimaNota.ToString
                .Item(Me.chkBloccaFattAcqDataPrecedente.DataBind.Alias).ValueEx = IIf(p.Controlli.BloccaFattAcqDataPrecedente, "Y", "N").ToString

                .Item(Me.chkBloccaFattAcqNumAtCard.DataBind.Alias).ValueEx = IIf(p.Controlli.BloccaFattAcqNumAtCard, "Y", "N").ToString
                .Item(Me.chkAbilitaRangeDateDocAcq.DataBind.Alias).ValueEx = IIf(p.Controlli.AbilitaRangeDateDocAcq, "Y", "N").ToString

                ' The nullable date is written as a four-digit year, two-digit month and two-digit
                ' day with no separators, which is the raw format of a dt_DATE user data source.
                ' Nothing clears the field to an empty string.
                If p.Controlli.DataAcqInizio IsNot Nothing Then
                    .Item(Me.txtDataAcqInizio.DataBind.Alias).ValueEx = p.Controlli.DataAcqInizio.Value.ToString("yyyyMMdd")
                Else
                    .Item(Me.txtDataAcqInizio.DataBind.Alias).ValueEx = ""
                End If

                If p.Controlli.DataAcqFine IsNot Nothing Then
                    .Item(Me.txtDataAcqFine.DataBind.Alias).ValueEx = p.Controlli.DataAcqFine.Value.ToString("yyyyMMdd")
                Else
                    .Item(Me.txtDataAcqFine.DataBind.Alias).ValueEx = ""
                End If

                .Item(Me.chkAbilitaRangeDateDocVen.DataBind.Alias).ValueEx = IIf(p.Controlli.AbilitaRangeDateDocVen, "Y", "N").ToString

                If p.Controlli.DataVenInizio IsNot Nothing Then
                    .Item(Me.txtDataVenInizio.DataBind.Alias).ValueEx = p.Controlli.DataVenInizio.Value.ToString("yyyyMMdd")
                Else
                    .Item(Me.txtDataVenInizio.DataBind.Alias).ValueEx = ""
                End If

                If p.Controlli.DataVenFine IsNot Nothing Then
                    .Item(Me.txtDataVenFine.DataBind.Alias).ValueEx = p.Controlli.DataVenFine.Value.ToString("yyyyMMdd")
                Else
                    .Item(Me.txtDataVenFine.DataBind.Alias).ValueEx = ""
                End If

            End With


            ' These two values are set through SetUdsValue, which is keyed by item UID rather than
            ' by the bound alias. For example, a LimiteFuturoGG of 30 is written as "30".
            SetUdsValue(oForm, UID_txtLimiteFuturoGG, p.Controlli.LimiteFuturoGG.ToString)
            SetUdsValue(oForm, UID_chkBloccaSeSuperoPlafondDI, If(p.Controlli.BloccaFattureCheSuperanoPlafondDichiarazioneIntento, "Y", "N"))

        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the controls directly (Checked, Value, String) rather than their data sources, and
    ''' overwrites every Controlli field that SetData showed. Fields whose controls were never
    ''' filled are overwritten too.
    ''' </summary>
    Public Overrides Sub UpdateParams()

        With Me.Params
            .Controlli.BloccaPrimaNotaPerGruppoSerie = Me.chkBloccaPrimaNotaPerGruppoSerie.Checked
            ' The text of the short-number field is converted with CShort, matching the
            ' dt_SHORT_NUMBER source it is bound to.
            .Controlli.GruppoSeriePrimaNota = CShort(Me.txtGruppoSeriePrimaNota.Value)
            .Controlli.BloccaFattAcqDataPrecedente = Me.chkBloccaFattAcqDataPrecedente.Checked
            .Controlli.BloccaFattAcqNumAtCard = Me.chkBloccaFattAcqNumAtCard.Checked
            .Controlli.AbilitaRangeDateDocAcq = Me.chkAbilitaRangeDateDocAcq.Checked

            ' String is the displayed text of the date field. An empty field stores Nothing, and
            ' any other text is parsed by AddOn.StringToDate.
            If Me.txtDataAcqInizio.String = "" Then
                .Controlli.DataAcqInizio = Nothing
            Else
                .Controlli.DataAcqInizio = AddOn.StringToDate(Me.txtDataAcqInizio.String)

            End If

            If Me.txtDataAcqFine.String = "" Then
                .Controlli.DataAcqFine = Nothing
            Else
                .Controlli.DataAcqFine = AddOn.StringToDate(Me.txtDataAcqFine.String)

            End If

            .Controlli.AbilitaRangeDateDocVen = Me.chkAbilitaRangeDateDocVen.Checked

            If Me.txtDataVenInizio.String = "" Then
                .Controlli.DataVenInizio = Nothing
            Else
                .Controlli.DataVenInizio = AddOn.StringToDate(Me.txtDataVenInizio.String)
            End If

            If Me.txtDataVenFine.String = "" Then
                .Controlli.DataVenFine = Nothing
            Else
                .Controlli.DataVenFine = AddOn.StringToDate(Me.txtDataVenFine.String)
            End If

            ' Text that is not numeric, including an empty field, is stored as 0. Numeric text
            ' such as "15" is stored as 15 through CInt.
            If Not IsNumeric(Me.txtLimiteFuturoGG.Value) Then
                .Controlli.LimiteFuturoGG = 0
            Else
                .Controlli.LimiteFuturoGG = CInt(Me.txtLimiteFuturoGG.Value)
            End If
            .Controlli.BloccaFattureCheSuperanoPlafondDichiarazioneIntento = Me.chkBloccaSeSuperoPlafondDI.Checked
        End With

    End Sub
End Class
