Imports VELLANIA.Common

Friend NotInheritable Class frmParametriOneriBancari
    Inherits frmParametriSchedaBase

#Region " Private Variables Declaration "

    ' XML Uids
    Private Const UID_chkAbilitaPagamentiIngresso As String = "chkOBABIPI"
    Private Const UID_chkAbilitaPagamentiUscita As String = "chkOBABIPU"
    Private Const UID_cboCausale As String = "cboOBCAUSA"

    ''' <summary>
    ''' These hold the Specific objects found in SetControls. They are Nothing until that call.
    ''' </summary>
    Private chkAbilitaPagamentiIngresso As SAPbouiCOM.CheckBox
    Private chkAbilitaPagamentiUscita As SAPbouiCOM.CheckBox
    Private cboCausale As SAPbouiCOM.ComboBox

#End Region

    Public Sub New(ByVal params As BO.Parametri)
        MyBase.New(params)
        SetForm()
    End Sub

    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            Return String.Format("{0}_ParametriOneriBancari", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriOneriBancari
        End Get
    End Property

#Region " Private Methods "

    ''' <summary>
    ''' SetData reads DataBind.Alias from the control fields, so it must run after SetControls and
    ''' SetUDSAndBind. LoadCombo fills the valid values before the stored code is written to the
    ''' combo.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        LoadCombo()
        SetData(Params)
    End Sub

    Private Sub SetControls()

        Dim oForm As SAPbouiCOM.Form = FormObject

        chkAbilitaPagamentiIngresso = oForm.Items.Item(UID_chkAbilitaPagamentiIngresso).Specific
        chkAbilitaPagamentiUscita = oForm.Items.Item(UID_chkAbilitaPagamentiUscita).Specific
        cboCausale = oForm.Items.Item(UID_cboCausale).Specific

    End Sub

    Private Sub SetUDSAndBind()
        Dim oForm As SAPbouiCOM.Form = FormObject
        AddOn.AddUDSAndBind(oForm, UID_chkAbilitaPagamentiIngresso, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_chkAbilitaPagamentiUscita, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        ' The combo's source is sized 4, while each checkbox source is sized 1 to hold a single Y
        ' or N.
        AddOn.AddUDSAndBind(oForm, UID_cboCausale, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 4)

    End Sub

    Private Sub LoadCombo()
        Dim oList As IList(Of Common.BO.JournalEntryCode)
        oList = Common.DAL.JournalEntryCodesDM.GetAll()
        ' The blank entry comes first so the combo can show no journal entry code. If GetAll
        ' returns an empty list, the blank entry is the only choice.
        cboCausale.ValidValues.Add("", "")
        For Each oCode As Common.BO.JournalEntryCode In oList
            cboCausale.ValidValues.Add(oCode.Code, oCode.Name)
        Next
    End Sub

    Private Sub SetData(ByVal p As BO.Parametri)
        Try
            Dim dss As SAPbouiCOM.UserDataSources = FormObject.DataSources.UserDataSources
            ' IIf returns Object, hence the ToString call. For example, AbilitaPerPagamentiEntrata
            ' = True stores "Y" and False stores "N".
            dss.Item(chkAbilitaPagamentiIngresso.DataBind.Alias).ValueEx = IIf(p.OneriBancari.AbilitaPerPagamentiEntrata, "Y", "N").ToString
            dss.Item(chkAbilitaPagamentiUscita.DataBind.Alias).ValueEx = IIf(p.OneriBancari.AbilitaPerPagamentiUscita, "Y", "N").ToString
            dss.Item(cboCausale.DataBind.Alias).ValueEx = p.OneriBancari.CausalePrimaNota
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' The checkboxes are read through Checked, and the combo through its data source value looked
    ''' up by UID. This changes the shared Params instance in place.
    ''' </summary>
    Public Overrides Sub UpdateParams()
        With Params
            .OneriBancari.AbilitaPerPagamentiEntrata = chkAbilitaPagamentiIngresso.Checked
            .OneriBancari.AbilitaPerPagamentiUscita = chkAbilitaPagamentiUscita.Checked
            .OneriBancari.CausalePrimaNota = AddOn.GetUdsValue(FormObject, UID_cboCausale)
        End With
    End Sub

#End Region

End Class

''' <summary>
''' Same construction sequence as the bank-charges sheet, with a single checkbox and no combo to
''' load.
''' </summary>
Friend NotInheritable Class frmParametriAutorizzazioniBP
    Inherits frmParametriSchedaBase

#Region " Private Variables Declaration "

    ' XML Uids
    Private Const UID_chkAbilitaAutorizzazioni As String = "chkABABILI"


    Private chkAbilitaAutorizzazioni As SAPbouiCOM.CheckBox

#End Region

    Public Sub New(ByVal params As BO.Parametri)
        MyBase.New(params)
        SetForm()
    End Sub

    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            Return String.Format("{0}_ParametriAutorizzazioniBP", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriAutorizzazioniBp
        End Get
    End Property

#Region " Private Methods "

    ''' <summary>
    ''' Binding must come before SetData, because SetData looks up the source through the checkbox's
    ''' DataBind.Alias.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetData(Params)
    End Sub

    Private Sub SetControls()
        Dim oForm As SAPbouiCOM.Form = FormObject
        chkAbilitaAutorizzazioni = CType(oForm.Items.Item(UID_chkAbilitaAutorizzazioni).Specific, SAPbouiCOM.CheckBox)
    End Sub

    Private Sub SetUDSAndBind()
        Dim oForm As SAPbouiCOM.Form = FormObject
        AddOn.AddUDSAndBind(oForm, UID_chkAbilitaAutorizzazioni, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub SetData(ByVal p As BO.Parametri)
        Try
            Dim dss As SAPbouiCOM.UserDataSources = FormObject.DataSources.UserDataSources
            ' Abilitate = True gives "Y", which the bound checkbox shows as checked.
            dss.Item(chkAbilitaAutorizzazioni.DataBind.Alias).ValueEx = IIf(p.AutorizzazioniBp.Abilitate, "Y", "N").ToString
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Writes back only the Abilitate flag. Other sections of Params are left unchanged.
    ''' </summary>
    Public Overrides Sub UpdateParams()
        With Params
            .AutorizzazioniBp.Abilitate = chkAbilitaAutorizzazioni.Checked
        End With
    End Sub

#End Region

End Class
