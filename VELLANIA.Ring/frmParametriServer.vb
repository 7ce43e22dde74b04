' Runs the tab with the server settings: SMTP server, user, password and port, plus the database
' login and connection string, taken from Parametri.ServerSmtp and Parametri.ConnessioneDb.
' SetForm looks up and binds the items, installs the event filters, and then loads the values.
' SBO_Application_ItemEvent handles two buttons on this form only: one sends a test email with the
' SMTP values currently typed in, and the other pastes the connection string from
' ServiziParametri. UpdateParams writes every field back into Me.Params.
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.DAL

Partial Friend NotInheritable Class frmParametriServer
    Inherits frmParametriSchedaBase


#Region "Controls"

#Region "UID"

    Private Const UID_txtSmtpServer As String = "txtServer"
    Private Const UID_txtSmtpUtente As String = "txtUtente"
    Private Const UID_txtSmtpPassword As String = "txtPasswor"
    Private Const UID_txtSmtpPorta As String = "txtPorta"
    Private Const UID_cmdMailTest As String = "cmdMailTes"

    Private Const UID_chkDbIntegratedSecurity As String = "chkDbIntSe"
    Private Const UID_txtDbUtente As String = "txtDbUtent"
    Private Const UID_txtDbPassword As String = "txtDbPassw"
    Private Const UID_txtDbStringaConnessione As String = "txtDbCoStr"
    ''' <summary>
    ''' The paste button uses the item UID "21" as it stands in the layout.
    ''' </summary>
    Private Const UID_btnIncollaStringaConnessione As String = "21"

#End Region

    Private txtSmtpServer As SAPbouiCOM.EditText
    Private txtSmtpUtente As SAPbouiCOM.EditText
    Private txtSmtpPassword As SAPbouiCOM.EditText
    Private txtSmtpPorta As SAPbouiCOM.EditText
    Private chkDbIntegratedSecurity As SAPbouiCOM.CheckBox
    Private txtDbUtente As SAPbouiCOM.EditText
    Private txtDbPassword As SAPbouiCOM.EditText
    Private txtDbStringaConnessione As SAPbouiCOM.EditText

#End Region

#Region "Member variables"

    ''' <summary>
    ''' This is the unique ID of this form instance. The item event handler compares it with
    ''' pVal.FormUID so that it ignores events from other forms.
    ''' </summary>
    Private FormUniqueID As String
#End Region


    Public Sub New(params As BO.Parametri)
        MyBase.New(params)

        ' It is captured after the base constructor has provided FormObject and before SetForm
        ' installs the event handling that relies on it.
        Me.FormUniqueID = Me.FormObject.UniqueID

        SetForm()
    End Sub

    Protected Overrides ReadOnly Property FORM_TYPE As String
        Get
            ' With the fixed prefix this gives "BRABENEX_ParametriServer".
            Return String.Format("{0}_ParametriServer", "BRABENEX")
        End Get
    End Property

    Protected Overrides ReadOnly Property XmlData As String
        Get
            Return My.Resources.ParametriServer
        End Get
    End Property

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()
        SetData(Me.Params)
    End Sub

    Private Sub SetControls()
        With Me.FormObject

            txtSmtpServer = .Items.Item(UID_txtSmtpServer).Specific
            txtSmtpUtente = .Items.Item(UID_txtSmtpUtente).Specific
            txtSmtpPassword = .Items.Item(UID_txtSmtpPassword).Specific
            ' Both password fields are masked, but they are still bound to plain short-text
            ' sources of up to 100 characters.
            txtSmtpPassword.IsPassword = True
            txtSmtpPorta = .Items.Item(UID_txtSmtpPorta).Specific

            chkDbIntegratedSecurity = .Items.Item(UID_chkDbIntegratedSecurity).Specific
            txtDbUtente = .Items.Item(UID_txtDbUtente).Specific
            txtDbPassword = .Items.Item(UID_txtDbPassword).Specific
            txtDbStringaConnessione = .Items.Item(UID_txtDbStringaConnessione).Specific
            txtDbPassword.IsPassword = True
        End With
    End Sub

    Private Sub SetUDSAndBind()

        Dim oForm As SAPbouiCOM.Form = Me.FormObject
        AddOn.AddUDSAndBind(oForm, UID_txtSmtpServer, "UDS_1", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(oForm, UID_txtSmtpUtente, "UDS_2", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(oForm, UID_txtSmtpPassword, "UDS_3", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(oForm, UID_txtSmtpPorta, "UDS_4", SAPbouiCOM.BoDataType.dt_SHORT_NUMBER)

        AddOn.AddUDSAndBind(oForm, UID_chkDbIntegratedSecurity, "UDS_5", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 1)
        AddOn.AddUDSAndBind(oForm, UID_txtDbUtente, "UDS_6", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        AddOn.AddUDSAndBind(oForm, UID_txtDbPassword, "UDS_7", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 100)
        ' The connection string gets the longest source on this tab, 200 characters.
        AddOn.AddUDSAndBind(oForm, UID_txtDbStringaConnessione, "UDS_8", SAPbouiCOM.BoDataType.dt_SHORT_TEXT, 200)

    End Sub

    Private Sub SetData(ByVal p As BO.Parametri)

        With Me.FormObject.DataSources.UserDataSources

            .Item(Me.txtSmtpServer.DataBind.Alias).ValueEx = p.ServerSmtp.Server
            .Item(Me.txtSmtpUtente.DataBind.Alias).ValueEx = p.ServerSmtp.Utente
            .Item(Me.txtSmtpPassword.DataBind.Alias).ValueEx = p.ServerSmtp.Password
            .Item(Me.txtSmtpPorta.DataBind.Alias).ValueEx = p.ServerSmtp.Porta.ToString
            ' IIf returns Object, so ToString gives the "Y" or "N" string for the
            ' integrated-security checkbox.
            .Item(Me.chkDbIntegratedSecurity.DataBind.Alias).ValueEx = IIf(p.ConnessioneDb.IntegratedSecurity, "Y", "N").ToString
            .Item(Me.txtDbUtente.DataBind.Alias).ValueEx = p.ConnessioneDb.Utente
            .Item(Me.txtDbPassword.DataBind.Alias).ValueEx = p.ConnessioneDb.Password
            .Item(Me.txtDbStringaConnessione.DataBind.Alias).ValueEx = p.ConnessioneDb.StringaConnessione
        End With
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        ' The handler acts only on events for this form, and only after SAP has processed them
        ' (BeforeAction False), so BubbleEvent is never changed here.
        If pVal.FormUID = Me.FormUniqueID AndAlso Not pVal.BeforeAction Then

            Select Case pVal.EventType

                Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                    Select Case pVal.ItemUID
                        Case UID_cmdMailTest
                            Manage_cmdMailTest_Click()
                        Case UID_btnIncollaStringaConnessione
                            Manage_btnIncollaStringaConnessione_Click()
                    End Select


                ' When this form unloads, RemoveFilters is called so the filters set up in SetForm
                ' do not outlive it.
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    Me.RemoveFilters()

            End Select

        End If

    End Sub

    Private Sub Manage_cmdMailTest_Click()
        Dim utenteEmail As String = ""
        Dim oUser As SAPbobsCOM.Users
        Dim response As Long
        ' The current user's email comes from the SAP user record matching the company's
        ' UserSignature. If the record is not found, or has no email, the empty address leads to
        ' the warning below.
        oUser = DataContextBase.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUsers)

        If (oUser.GetByKey(DataContextBase.Company.UserSignature)) Then
            utenteEmail = oUser.eMail

        End If

        If utenteEmail.Length = 0 Then
            AddOn.sboApp.MessageBox("Nessun idirizzo e-mail impostato per l'utente corrente.")

        Else
            ' Button 1 ("Si") is the default, and only a return value of 1 sends the email.
            response = sboApp.MessageBox($"Verrà inviata una e-mail a {utenteEmail}. Confermi?", 1, "Si", "No")
            If response = 1 Then

                Try
                    ' The test uses the values currently in the text fields, not the saved
                    ' parameters, so settings can be tried before they are stored. The port text
                    ' is converted with CInt. The user's address is both sender and recipient.
                    Using mail = New PRINOFEN.Common.AppFX.Mail.SmtpMail(
                        txtSmtpServer.Value,
                        txtSmtpUtente.Value,
                        txtSmtpPassword.Value,
                        CInt(txtSmtpPorta.Value))

                        mail.From = utenteEmail
                        mail.AddRecipient(utenteEmail)
                        mail.Subject = $"Test invio e-mail da Addon {AddonInfo.Name}"
                        mail.Send()
                    End Using
                    AddOn.sboApp.MessageBox("e-mail inviata con successo.")

                Catch ex As Exception
                    ' Any SMTP or conversion error is shown in full in a message box, and nothing
                    ' is saved.
                    AddOn.sboApp.MessageBox(ex.ToString)
                End Try

            End If
        End If
    End Sub


    Private Sub Manage_btnIncollaStringaConnessione_Click()
        ' OrElse shows the prompt only when the field already has text. The default button is 2
        ' ("No"), and any answer other than 2 overwrites. For example, an empty field is filled
        ' without asking, while a filled field is replaced only when the user answers "Si" (1).
        If String.IsNullOrWhiteSpace(txtDbStringaConnessione.Value) OrElse AddOn.sboApp.MessageBox("Sovrascrivere la stringa di connessione attualmente impostata ?", 2, "Si", "No") <> 2 Then
            txtDbStringaConnessione.Value = ServiziParametri.GetStringaConnessione()

        End If
    End Sub

    ''' <summary>
    ''' Every server and database field is overwritten from the controls. The port text is converted
    ''' with CInt.
    ''' </summary>
    Public Overrides Sub UpdateParams()

        With Me.Params
            .ServerSmtp.Server = Me.txtSmtpServer.Value
            .ServerSmtp.Utente = Me.txtSmtpUtente.Value
            .ServerSmtp.Password = Me.txtSmtpPassword.Value
            .ServerSmtp.Porta = CInt(Me.txtSmtpPorta.Value)

            .ConnessioneDb.IntegratedSecurity = Me.chkDbIntegratedSecurity.Checked
            .ConnessioneDb.Utente = Me.txtDbUtente.Value
            .ConnessioneDb.Password = Me.txtDbPassword.Value
            .ConnessioneDb.StringaConnessione = Me.txtDbStringaConnessione.Value

        End With

    End Sub
End Class
