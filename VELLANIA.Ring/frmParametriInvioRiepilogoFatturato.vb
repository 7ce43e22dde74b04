' Runs the tab that holds the settings for sending the invoiced-summary email: subject, body, the
' Ccn text, an activity type and an attribute code, all taken from
' Parametri.InvioRiepilogoFatturato. SetForm looks up the five items, binds them to user data
' sources, fills both combo boxes from the DM classes, and then loads the stored values.
' UpdateParams copies the edited values back into Me.Params.
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Ring.DAL

Friend NotInheritable Class frmParametriInvioRiepilogoFatturato
    Inherits frmParametriSchedaBase


#Region "Controls"

#Region "UID"

    Private Const UID_txtOggettoMail As String = "txtIRFOGMA"
    Private Const UID_txtCorpoMail As String = "txtIRFCOMA"
    Private Const UID_txtCcn As String = "txtCcn"
    Private Const UID_cboTipoAttivita As String = "cboTipoAtt"
    Private Const UID_cboAttributi As String = "cboAttribu"

#End Region

    Private txtOggettoMail As SAPbouiCOM.EditText
    Private txtCorpoMail As SAPbouiCOM.EditText
    Private txtCcn As SAPbouiCOM.EditText
    Private cboTipoAttivita As SAPbouiCOM.ComboBox
    Private cboAttributi As SAPbouiCOM.ComboBox


#End Region


    Public Sub New(params As BO.Parametri)
        MyBase.New(params)

        SetForm()
    End Sub

    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            ' With the fixed prefix this gives "BRABENEX_ParametriInvioRiepilogoFatturato".
            Return String.Format("{0}_ParametriInvioRiepilogoFatturato", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriInvioRiepilogoFatturato
        End Get
    End Property

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        ' LoadCombo runs before SetData, so the stored activity code and attribute code are
        ' written after the matching combo entries already exist.
        LoadCombo()
        SetData(Me.Params)
    End Sub

    Private Sub SetControls()
        With Me.FormObject
            txtOggettoMail = .Items.Item(UID_txtOggettoMail).Specific
            txtCorpoMail = .Items.Item(UID_txtCorpoMail).Specific

            txtCcn = .Items.Item(UID_txtCcn).Specific
            cboTipoAttivita = .Items.Item(UID_cboTipoAttivita).Specific
            cboAttributi = .Items.Item(UID_cboAttributi).Specific

        End With
    End Sub

    Private Sub SetUDSAndBind()

        Dim oForm As SAPbouiCOM.Form = Me.FormObject
        ' Subject and Ccn are limited to 100 characters. The body uses long text, the activity
        ' combo holds a short number, and the attribute combo holds a code of up to 8 characters.
        AddOn.AddUDSAndBind(oForm, UID_txtOggettoMail, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(oForm, UID_txtCorpoMail, "UDS_2", SAPbouiCOM.BoDataType.dt_LONG_TEXT)

        AddOn.AddUDSAndBind(oForm, UID_txtCcn, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(oForm, UID_cboTipoAttivita, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)
        AddOn.AddUDSAndBind(oForm, UID_cboAttributi, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 8)

    End Sub

    Private Sub LoadCombo()

        ' Each activity type becomes a combo entry with its code, as text, as the key and its name
        ' as the label. The collection is then handed to ComUtils.Release once the loop has
        ' finished.
        Dim TipoAttivita = ActivityTypesDM.GetAll()
        For Each T In TipoAttivita
            Me.cboTipoAttivita.ValidValues.Add(T.Code.ToString, T.Name)
        Next
        PRINOFEN.Common.AppFX.Utils.ComUtils.Release(TipoAttivita)

        Dim attributi = AttributoAllegatoDM.GetAll()
        ' A blank first entry lets the user pick no attribute, which stores an empty code.
        cboAttributi.ValidValues.Add("", "")
        For Each att In attributi
            Me.cboAttributi.ValidValues.Add(att.Codice, att.Descrizione)

        Next


    End Sub

    Private Sub SetData(ByVal p As BO.Parametri)

        With Me.FormObject.DataSources.UserDataSources
            .Item(Me.txtOggettoMail.DataBind.Alias).ValueEx = p.InvioRiepilogoFatturato.OggettoMail
            .Item(Me.txtCorpoMail.DataBind.Alias).ValueEx = p.InvioRiepilogoFatturato.CorpoMail
            .Item(Me.txtCcn.DataBind.Alias).ValueEx = p.InvioRiepilogoFatturato.Ccn
            ' The numeric activity type is written as text so that it matches the keys LoadCombo
            ' added with T.Code.ToString.
            .Item(Me.cboTipoAttivita.DataBind.Alias).ValueEx = p.InvioRiepilogoFatturato.TipoAttivita.ToString
            .Item(Me.cboAttributi.DataBind.Alias).ValueEx = p.InvioRiepilogoFatturato.CodiceAttributo
        End With
    End Sub


    Public Overrides Sub UpdateParams()

        With Me.Params
            .InvioRiepilogoFatturato.OggettoMail = Me.txtOggettoMail.Value
            .InvioRiepilogoFatturato.CorpoMail = Me.txtCorpoMail.Value
            .InvioRiepilogoFatturato.Ccn = Me.txtCcn.Value
            ' With no selection, TipoAttivita keeps its previous value instead of being reset.
            If Me.cboTipoAttivita.Selected IsNot Nothing Then
                .InvioRiepilogoFatturato.TipoAttivita = CInt(Me.cboTipoAttivita.Selected.Value)
            End If
            ' The attribute code is read from the user data source by item UID, so the blank entry
            ' comes back as an empty code.
            .InvioRiepilogoFatturato.CodiceAttributo = AddOn.GetUdsValue(Me.FormObject, UID_cboAttributi)
        End With

    End Sub
End Class
