' Opens an SAP Business One Choose From List for an object type using a small host form with no
' visible purpose of its own. The host form is created in the constructor, and Show then adds the
' CFL, a bound edit text, event filters and handlers to it before clicking the picker so the list
' opens. Item events are told apart by form UID. On the host form, a CFL event with selected
' objects raises SelezioneEffettuata. When the list form unloads, CflFormClosed is raised and the
' host form's close is scheduled. Handlers for GetConditions must be attached before Show, because
' that event fires while the CFL is being built.
Imports VELLANIA.Common.Servizi
Imports SAPbouiCOM

Namespace UI
    Partial Public Class ChooseFromListHelper

        ''' <summary>
        ''' Raised with the newly added CFL before it opens, so a handler can set conditions on it.
        ''' </summary>
        Public Event GetConditions(cfl As ChooseFromList)
        Public Event SelezioneEffettuata(cflEvent As ChooseFromListEvent)
        ''' <summary>
        ''' Raised when the list form unloads, whether or not anything was chosen; the host form
        ''' closes about half a second later.
        ''' </summary>
        Public Event CflFormClosed(istanza As ChooseFromListHelper)

        ''' <summary>
        ''' Every instance uses this same form type, and event filters are added and removed by
        ''' type, not by instance.
        ''' </summary>
        Private Const FORM_TYPE As String = "BRABENEX_CFLFAKEFORM"
        Private Const UID_txtEditText As String = "txt"
        Private Const UID_CFL As String = "CFL1"

        Private Form As SAPbouiCOM.Form 'Questa form serve solo per richiamare il CFL.
        Private FormUniqueID As String

        ''' <summary>
        ''' UID of the list form, read in Show right after ClickPicker; it is empty until Show runs.
        ''' </summary>
        Private SapCflUniqueID As String

        Private oEditText As EditText

        Private _ObjType As String
        Private _SelezioneMultipla As Boolean

        Public Sub New(objType As String, selezioneMultipla As Boolean)
            _ObjType = objType
            _SelezioneMultipla = selezioneMultipla

            ' The host form's UID is stored so the item-event handler can separate its events from
            ' the list form's.
            CreateFakeForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            ' Shrunk to 50 by 50 because the host form only carries the CFL.
            Form.Height = 50
            Form.Width = 50
            Form.Freeze(False)
        End Sub

        Public Sub New(objType As String)
            Me.New(objType, False)
        End Sub

        Public Sub New(objType As SAPbobsCOM.BoObjectTypes)
            Me.New(CStr(objType), False)
        End Sub

        Public Sub New(objType As SAPbobsCOM.BoObjectTypes, selezioneMultipla As Boolean)
            Me.New(CStr(objType), selezioneMultipla)
        End Sub

        Private Sub CreateFakeForm()
            Dim creationParams As FormCreationParams = CType(AddOn.sboApp.CreateObject(BoCreatableObjectType.cot_FormCreationParams), FormCreationParams)
            creationParams.FormType = FORM_TYPE
            creationParams.UniqueID = GenerateFormUID()
            Form = AddOn.sboApp.Forms.AddEx(creationParams)
        End Sub

        ''' <summary>
        ''' Show adds the CFL and the edit item under fixed UIDs, so it is meant to run once per
        ''' instance.
        ''' </summary>
        Public Sub Show()
            SetForm()
            oEditText.ClickPicker()
            ' Relies on ClickPicker having made the list form the active form, so its UID can be
            ' taken from ActiveForm.
            SapCflUniqueID = AddOn.sboApp.Forms.ActiveForm.UniqueID
        End Sub

        ''' <summary>
        ''' The CFL and the EditDS data source must exist before SetControls binds the edit text to
        ''' them; filters and handlers come last, once the form is complete.
        ''' </summary>
        Private Sub SetForm()
            SetCfl()
            SetUDSAndBind()
            SetControls()
            SetEventFilters()
            AddHandlers()
        End Sub

        Private Sub SetCfl()
            Dim cciParams As ChooseFromListCreationParams
            Dim oCFL As ChooseFromList

            cciParams = AddOn.sboApp.CreateObject(BoCreatableObjectType.cot_ChooseFromListCreationParams)
            cciParams.MultiSelection = _SelezioneMultipla
            cciParams.ObjectType = _ObjType
            cciParams.UniqueID = UID_CFL
            oCFL = Form.ChooseFromLists.Add(cciParams)

            ' Raised synchronously, so any conditions a handler sets are in place before the
            ' picker is clicked.
            RaiseEvent GetConditions(oCFL)
        End Sub

        Private Sub SetControls()
            Dim itemAdded As Item = Form.Items.Add(UID_txtEditText, BoFormItemTypes.it_EDIT)
            oEditText = CType(itemAdded.Specific, EditText)
            ' Bound to the EditDS user data source that SetUDSAndBind added just before.
            oEditText.DataBind.SetBound(True, "", "EditDS")
            oEditText.ChooseFromListUID = UID_CFL
        End Sub

        Private Sub SetUDSAndBind()
            Form.DataSources.UserDataSources.Add("EditDS", BoDataType.dt_SHORT_TEXT, 254)
        End Sub

        Private Sub SetEventFilters()
            AddEventFilter(BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
        End Sub

        Private Sub RemoveFilters()
            RemoveEventFilters(FORM_TYPE)
        End Sub

        Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
            Select Case FormUID
                Case FormUniqueID
                    ' Branch for the host form: only after-action events are handled here.
                    If Not pVal.BeforeAction Then
                        Select Case pVal.EventType
                            Case BoEventTypes.et_FORM_UNLOAD
                                RemoveFilters()
                                RemoveHandlers()
                            Case BoEventTypes.et_CHOOSE_FROM_LIST
                                Dim oCFLEvento As ChooseFromListEvent = CType(pVal, ChooseFromListEvent)
                                If Not oCFLEvento.BeforeAction Then
                                    ' SelectedObjects is Nothing when the list closes without a
                                    ' choice, so no selection event is raised in that case.
                                    If Not oCFLEvento.SelectedObjects Is Nothing Then
                                        RaiseEvent SelezioneEffettuata(oCFLEvento)
                                    End If
                                End If
                        End Select
                    End If
                ' Branch for the list form opened by Show.
                Case SapCflUniqueID
                    If Not pVal.BeforeAction Then
                        Select Case pVal.EventType
                            Case BoEventTypes.et_FORM_UNLOAD
                                ' The host close runs on another task after a 500 ms delay, so it
                                ' happens outside this unload event; CflFormClosed is raised right
                                ' away, before the host has closed.
                                System.Threading.Tasks.Task.Factory.StartNew(Sub() DelayedFormClose()) '<-- necessario chiudere la form in modo asincrono, altrimenti da un problema su hana.
                                RaiseEvent CflFormClosed(Me)
                        End Select
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Runs on a worker task; when the host form then unloads, the branch above removes its
        ''' filters and handlers.
        ''' </summary>
        Private Sub DelayedFormClose()
            Threading.Thread.Sleep(500)
            Form.Close()
        End Sub

    End Class
End Namespace
