' Abstract base for parameter forms: a derived class supplies the form type, the XML layout and
' UpdateParams, and the base creates the form, keeps the Parametri object and turns after-action
' events into events and hooks. Presses on cmdOk raise SaveClicked, other presses and
' choose-from-list events go to overridable methods, and unloading raises FormClosedByUser unless
' Close started it.
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Ring.BO

Partial Friend MustInherit Class frmParametriSchedaBase

#Region "Uid Controlli"

    Private Const UID_cmdOK As String = "cmdOk"

#End Region

#Region "Variabili"

    'Form attiva o collegata
    Private Form As SAPbouiCOM.Form

    'Uid della form
    Private FormUniqueID As String

    Private _Params As Parametri

    ''' <summary>
    ''' True only while Close runs Form.Close, so an unload seen during that call is not reported as
    ''' closed by the user.
    ''' </summary>
    Private _FormClosedProgrammatic As Boolean

#End Region

#Region "Interfaccia"

    Public Event SaveClicked()
    Public Event FormClosedByUser()

#End Region

#Region "Costanti"

    Protected MustOverride ReadOnly Property FORM_TYPE() As String

    Protected MustOverride ReadOnly Property XmlData() As String

#End Region

#Region "Metodi Astratti"

    Public MustOverride Sub UpdateParams()

#End Region

#Region "Proprietà"

    Public ReadOnly Property FormObject() As SAPbouiCOM.Form
        Get
            Return Form
        End Get
    End Property

    Public ReadOnly Property Params() As Parametri
        Get
            Return _Params
        End Get
    End Property

#End Region

#Region "Metodi pubblici"

    ''' <summary>
    ''' FORM_TYPE and XmlData are read inside the base constructor, before a derived class's field
    ''' initializers and constructor body run, so their overrides must not depend on state set
    ''' there. Exceptions are logged and shown, not rethrown.
    ''' </summary>
    Public Sub New(params As Parametri)
        Try
            _Params = params

            Dim oCreationPackage As SAPbouiCOM.FormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
            oCreationPackage.FormType = FORM_TYPE
            oCreationPackage.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(XmlData)
            oCreationPackage.UniqueID = AddOn.GenerateFormUID()
            Form = AddOn.sboApp.Forms.AddEx(oCreationPackage)
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()
            Form.Freeze(False)
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString), 1, "Ok")
        End Try
    End Sub

    ''' <summary>
    ''' Mostra la form
    ''' </summary>
    Public Overridable Sub Show()
        If Form IsNot Nothing Then
            Form.Visible = True
        End If
    End Sub

    Public Sub Close()
        _FormClosedProgrammatic = True
        Form.Close()
        _FormClosedProgrammatic = False
    End Sub

#End Region

#Region "Metodi privati"

    Private Sub SetForm()
        SetEventFilters()

        Form.Settings.Enabled = False

        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)

    End Sub

#End Region

#Region "Eventi"

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction Then
            Select Case pVal.EventType
                Case BoEventTypes.et_ITEM_PRESSED
                    ' cmdOk never reaches OnAfterItemPressed; saving is left to whoever handles
                    ' SaveClicked.
                    If pVal.ItemUID = UID_cmdOK Then
                        RaiseEvent SaveClicked()
                    Else
                        OnAfterItemPressed(pVal)
                    End If
                Case BoEventTypes.et_CHOOSE_FROM_LIST
                    OnAfterChooseFromList(pVal)
                Case BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
                    If Not _FormClosedProgrammatic Then
                        RaiseEvent FormClosedByUser()
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Empty by default; derived forms override it to react after presses on their own items.
    ''' </summary>
    Protected Overridable Sub OnAfterItemPressed(ByRef pVal As ItemEvent)

    End Sub

    Protected Overridable Sub OnAfterChooseFromList(ByRef pVal As SAPbouiCOM.ItemEvent)

    End Sub

#End Region
End Class
