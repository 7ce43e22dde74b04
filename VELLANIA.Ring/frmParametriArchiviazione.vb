' Child tab of the parameters dialog for document archiving, binding a folder path, a default
' attribute code chosen from the attribute list, and a flag to user data sources. The constructor
' builds the form through the base class, then looks up controls, binds them, fills the combo and
' copies the current values in. UpdateParams later copies the edited values back into Params.
Imports VELLANIA.Common
Imports VELLANIA.Ring.BO

Friend NotInheritable Class frmParametriArchiviazione
    Inherits frmParametriSchedaBase

    Private Const UID_txtDoArPath As String = "txtDoArPat"
    Private Const UID_cboAttributi As String = "cboAttribu"
    Private Const UID_chkAbilitaRichiestaArchiviazioneDopoAggiunta As String = "chkDOABRIA"

    Private txtDoArPath As SAPbouiCOM.EditText
    Private cboAttributi As SAPbouiCOM.ComboBox
    Private chkAbilitaRichiestaArchiviazioneDopoAggiunta As SAPbouiCOM.CheckBox

    Public Sub New(parametri As Parametri)
        MyBase.New(parametri)
        SetForm()
    End Sub

    ''' <summary>
    ''' The form type is a fixed prefix followed by this tab's name.
    ''' </summary>
    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            Return String.Format("{0}_ParametriArchiviazione", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriArchiviazione
        End Get
    End Property

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        LoadCombo()
        SetData(Me.Params)
    End Sub

    Private Sub SetControls()
        With Me.FormObject
            txtDoArPath = .Items.Item(UID_txtDoArPath).Specific
            cboAttributi = .Items.Item(UID_cboAttributi).Specific
            chkAbilitaRichiestaArchiviazioneDopoAggiunta = .Items.Item(UID_chkAbilitaRichiestaArchiviazioneDopoAggiunta).Specific
        End With
    End Sub

    Private Sub SetUDSAndBind()
        Dim frm As SAPbouiCOM.Form = Me.FormObject
        ' The UDS lengths bound the stored values: 8 characters for the attribute code and 1 for
        ' the checkbox's Y/N.
        AddOn.AddUDSAndBind(frm, UID_txtDoArPath, "UDS_1", SAPbouiCOM.BoDataType.dt_LONG_TEXT)
        AddOn.AddUDSAndBind(frm, UID_cboAttributi, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 8)
        AddOn.AddUDSAndBind(frm, UID_chkAbilitaRichiestaArchiviazioneDopoAggiunta, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub LoadCombo()
        Dim attributi = DAL.AttributoAllegatoDM.GetAll
        ' The empty first entry lets the user leave the default attribute unset.
        cboAttributi.ValidValues.Add("", "")
        For Each attributo In attributi
            cboAttributi.ValidValues.Add(attributo.Codice, attributo.Descrizione)
        Next
    End Sub

    Private Sub SetData(p As Parametri)
        With Me.FormObject.DataSources.UserDataSources
            .Item(txtDoArPath.DataBind.Alias).ValueEx = p.Archiviazione.CartellaArchiviazioneDocumenti
            .Item(cboAttributi.DataBind.Alias).ValueEx = p.Archiviazione.CodiceAttributoDefault
            ' The checkbox data source holds Y or N, derived from the Boolean setting.
            .Item(chkAbilitaRichiestaArchiviazioneDopoAggiunta.DataBind.Alias).ValueEx = IIf(p.Archiviazione.AbilitaRichiestaArchiviazioneDopoAggiunta, "Y", "N").ToString
        End With
    End Sub

    Public Overrides Sub UpdateParams()
        With Me.Params
            .Archiviazione.CartellaArchiviazioneDocumenti = txtDoArPath.Value
            ' The combo value is read from its data source, while the path and the flag come
            ' straight from the controls.
            .Archiviazione.CodiceAttributoDefault = AddOn.GetUdsValue(FormObject, UID_cboAttributi)
            .Archiviazione.AbilitaRichiestaArchiviazioneDopoAggiunta = chkAbilitaRichiestaArchiviazioneDopoAggiunta.Checked
        End With
    End Sub

End Class
