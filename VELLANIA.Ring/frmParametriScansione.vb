
''' <summary>
''' Form that edits the scanning settings held in the shared parameter object. When built, it
''' fetches its controls, binds each one to a user data source, fills the colour combo and copies
''' the current settings into those sources; UpdateParams later copies the control values back into
''' the parameters. Resolutions are shown with a decimal dot and stored with a comma, and the two
''' check boxes map to Y and N.
''' </summary>
Friend NotInheritable Class frmParametriScansione
    Inherits frmParametriSchedaBase

#Region " UID Controls "
    Private Const UID_chkCarScan As String = "chkCarScan"
    Private Const UID_txtRisoOri As String = "txtRisoOri"
    Private Const UID_txtRisoVer As String = "txtRisoVer"
    Private Const UID_cboColore As String = "cboColore"
    Private Const UID_chkVisInte As String = "chkVisInte"
#End Region

#Region " Variables "
    Private chkCarScan As SAPbouiCOM.CheckBox
    Private txtRisoOri As SAPbouiCOM.EditText
    Private txtRisoVer As SAPbouiCOM.EditText
    Private cboColore As SAPbouiCOM.ComboBox
    Private chkVisInte As SAPbouiCOM.CheckBox
#End Region

#Region " Constructor "
    Public Sub New(ByVal params As BO.Parametri)

        MyBase.New(params)

        ' Runs after the base constructor because it uses FormObject and Params straight away.
        SetForm()

    End Sub
#End Region

#Region " Properties "

    Protected Overrides ReadOnly Property FORM_TYPE() As String
        Get
            Return String.Format("{0}_ParametriScansione", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData() As String
        Get
            Return My.Resources.ParametriScansione
        End Get
    End Property

#End Region

#Region " Methods "
    Private Sub SetForm()

        SetControls()

        ' Binding must come before SetData, which writes through each control's DataBind.Alias.
        SetUDSAndBind()

        ' The combo values must exist before SetData selects one by TipoDocumento.
        Call LoadCombo()

        Call SetData(Params)

    End Sub

    Private Sub SetControls()
        With FormObject
            chkCarScan = .Items.Item(UID_chkCarScan).Specific
            txtRisoOri = .Items.Item(UID_txtRisoOri).Specific
            txtRisoVer = .Items.Item(UID_txtRisoVer).Specific
            cboColore = .Items.Item(UID_cboColore).Specific
            chkVisInte = .Items.Item(UID_chkVisInte).Specific
        End With
    End Sub

    Private Sub SetUDSAndBind()
        With FormObject
            ' The check boxes and the combo use one-character text sources (Y/N, or 0 to 2), while
            ' the resolutions use quantity sources.
            Common.AddOn.AddUDSAndBind(FormObject, UID_chkCarScan, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
            Common.AddOn.AddUDSAndBind(FormObject, UID_txtRisoOri, "UDS_2", SAPbouiCOM.BoDataType.dt_QUANTITY)
            Common.AddOn.AddUDSAndBind(FormObject, UID_txtRisoVer, "UDS_3", SAPbouiCOM.BoDataType.dt_QUANTITY)
            Common.AddOn.AddUDSAndBind(FormObject, UID_cboColore, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
            Common.AddOn.AddUDSAndBind(FormObject, UID_chkVisInte, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        End With
    End Sub

    Private Sub LoadCombo()
        With cboColore.ValidValues
            ' Keys 0, 1 and 2 must match TipoDocumento as text, because SetData writes
            ' TipoDocumento.ToString and UpdateParams reads the selected value back.
            .Add("0", "Bianco e nero")
            .Add("1", "Scala di grigi")
            .Add("2", "Colore")
        End With
    End Sub

    Private Sub SetData(ByVal p As BO.Parametri)
        Try

            With FormObject.DataSources.UserDataSources

                .Item(chkCarScan.DataBind.Alias).ValueEx = IIf(p.Scansione.CaricatoreAutomaticoFogli, "Y", "N").ToString
                ' Swapping comma for dot shows a decimal resolution with a dot, e.g. 300,5 becomes
                ' 300.5; UpdateParams reverses the swap.
                .Item(txtRisoOri.DataBind.Alias).ValueEx = p.Scansione.RisoluzioneX.ToString.Replace(",", ".")
                .Item(txtRisoVer.DataBind.Alias).ValueEx = p.Scansione.RisoluzioneY.ToString.Replace(",", ".")
                .Item(cboColore.DataBind.Alias).ValueEx = p.Scansione.TipoDocumento.ToString
                .Item(chkVisInte.DataBind.Alias).ValueEx = IIf(p.Scansione.VisualizzaInterfaccia, "Y", "N").ToString
            End With

        Catch ex As Exception
            ' A failure is logged and shown, and construction then goes on with the sources only
            ' partly filled.
            Common.Servizi.ServiziLog.LogException(ex)
            Common.AddOn.sboApp.MessageBox(ex.ToString())
        End Try
    End Sub

    Public Overrides Sub UpdateParams()

        With Me.Params

            .Scansione.CaricatoreAutomaticoFogli = chkCarScan.Checked
            .Scansione.RisoluzioneX = txtRisoOri.Value.Replace(".", ",")
            .Scansione.RisoluzioneY = txtRisoVer.Value.Replace(".", ",")
            ' With nothing selected, the previous TipoDocumento is kept.
            If cboColore.Selected IsNot Nothing Then
                .Scansione.TipoDocumento = cboColore.Selected.Value
            End If
            .Scansione.VisualizzaInterfaccia = chkVisInte.Checked

        End With

    End Sub

#End Region

End Class
