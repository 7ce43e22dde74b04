' Parameter tab for mass payments, where two checkboxes choose whether one payment is created per
' instalment, separately for outgoing and incoming payments. The constructor builds the tab by
' locating the controls and binding each to a one-character user data source. It then loads the
' current values from the shared Params object as Y or N. UpdateParams does the reverse, copying
' each box's Checked state back into the same Params object, so edits reach Params only when a
' caller invokes it.
Imports VELLANIA.Common
Imports SAPbouiCOM

Friend NotInheritable Class frmParametriPagamentiMassivi
    Inherits frmParametriSchedaBase

    ''' <summary>
    ''' Item UIDs must match the items in the form XML returned by XmlData; outgoing payments use
    ''' item 7 and incoming payments use item 6.
    ''' </summary>
    Private Const UID_chkPagUscitaCreaPagamentoPerRata As String = "7"
    Private Const UID_chkPagEntrataCreaPagamentoPerRata As String = "6"

    Private chkPagUscitaCreaPagamentoPerRata As CheckBox
    Private chkPagEntrataCreaPagamentoPerRata As CheckBox

    Public Sub New(params As BO.Parametri)
        MyBase.New(params)
        SetForm()
    End Sub

    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            Return String.Format("{0}_ParametriPagamentiMassivi", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriPagamentiMassivi
        End Get
    End Property

    ''' <summary>
    ''' SetControls must run first, because SetData passes the control fields it assigns, and they
    ''' stay Nothing until then.
    ''' </summary>
    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        CaricaCombo()
        SetData(Params)
    End Sub

    Private Sub SetControls()
        With MyBase.FormObject
            chkPagUscitaCreaPagamentoPerRata = .Items.Item(UID_chkPagUscitaCreaPagamentoPerRata).Specific
            chkPagEntrataCreaPagamentoPerRata = .Items.Item(UID_chkPagEntrataCreaPagamentoPerRata).Specific
        End With
    End Sub

    Private Sub SetUDSAndBind()
        Dim form = MyBase.FormObject
        AddOn.AddUDSAndBind(form, UID_chkPagUscitaCreaPagamentoPerRata, "UDS_1", BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(form, UID_chkPagEntrataCreaPagamentoPerRata, "UDS_2", BoDataType.dt_SHORT_TEXT, 1)
    End Sub

    Private Sub CaricaCombo()

    End Sub

    Private Sub SetData(p As BO.Parametri)
        Try
            Dim uds = MyBase.FormObject.DataSources.UserDataSources
            AddOn.SetUdsValue(uds, chkPagUscitaCreaPagamentoPerRata, If(p.PagamentiMassiviUscita.CreaUnPagamentoPerOgniRata, "Y", "N"))
            AddOn.SetUdsValue(uds, chkPagEntrataCreaPagamentoPerRata, If(p.PagamentiMassiviEntrata.CreaUnPagamentoPerOgniRata, "Y", "N"))
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    Public Overrides Sub UpdateParams()
        With Params
            .PagamentiMassiviUscita.CreaUnPagamentoPerOgniRata = chkPagUscitaCreaPagamentoPerRata.Checked
            .PagamentiMassiviEntrata.CreaUnPagamentoPerOgniRata = chkPagEntrataCreaPagamentoPerRata.Checked
        End With
    End Sub

End Class
