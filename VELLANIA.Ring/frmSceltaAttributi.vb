' Lets the user tick one or more attachment attributes in a grid and passes the chosen codes back
' through the AttributiScelti event. The constructor builds the form from an XML resource, stores
' the grid reference, registers the event filter and handlers, and then fills the grid from
' AttributoAllegatoDM.GetAll. After that, Show centres the form and displays it. The item event
' handler sends a click on the Sel column header to a select-all/clear-all toggle, and a click on
' cmdOk to validation, collection of the ticked codes, closing and raising the event. The Sel cell
' value "Y" is the single flag that toggling, validation and collection all read.
Partial Friend Class frmSceltaAttributi

    ''' <summary>
    ''' Serves as the form type when the form is created and as the key for adding and removing its
    ''' event filters.
    ''' </summary>
    Private FORM_TYPE As String = FORM_TYPE_SCELTA_ATTRIBUTI

    Private UID_grdElenco As String = "grdElenco"
    Private UID_cmdOk As String = "cmdOk"

    Private Const UID_ColAttributo As String = "CodAttrib"
    Private Const UID_ColDesAttributo As String = "DesAttrib"
    ''' <summary>
    ''' A row counts as ticked only when this column's value is exactly "Y". SelectAll writes "Y" or
    ''' "N".
    ''' </summary>
    Private Const UID_ColSel As String = "Sel"

    Private grdElenco As SAPbouiCOM.Grid
    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Set from Form.UniqueID in the constructor. The item handler compares each event's FormUID to
    ''' this value to pick out events for this instance.
    ''' </summary>
    Private FormUniqueID As String

    ''' <summary>
    ''' UID of the form that opened the picker. While it is empty, the owner check in the item
    ''' handler is skipped.
    ''' </summary>
    Private _OwnerUID As String = ""

    ''' <summary>
    ''' Handlers receive the selected codes in grid row order, plus the picker instance, which is
    ''' already closed when the event fires.
    ''' </summary>
    Friend Delegate Sub AttributiSceltiEventHandler(ByVal attributiScelti() As String, ByVal istance As frmSceltaAttributi)
    Friend Event AttributiScelti As AttributiSceltiEventHandler

#Region "Form"

#Region "Create & Remove"

    ''' <summary>
    ''' CreateForm must run first because every later step uses Form. FormUniqueID is set before the
    ''' handlers are added so that events can be matched to this instance.
    ''' </summary>
    Public Sub New()
        Try
            'carica il formType
            CreateForm()

            'Freeze Form
            Form.Freeze(True)

            'imposta l'UID della form
            FormUniqueID = Form.UniqueID

            'imposta form
            SetForm()

            'imposta i dati
            SetData()

            'Defrost Form
            Form.Freeze(False)

        Catch ex As Exception
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)
            ' Every exception is logged, but a COMException whose ErrorCode is -10 does not raise
            ' a message box.
            If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse DirectCast(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                VELLANIA.Common.AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
            End If
        End Try
    End Sub

    Private Sub CreateForm()
        Dim oFormCreationParams As SAPbouiCOM.FormCreationParams
        oFormCreationParams = VELLANIA.Common.AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        oFormCreationParams.FormType = FORM_TYPE
        'carica il template della form definita con il designer
        oFormCreationParams.XmlData = VELLANIA.Common.UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.SceltaAttributi)
        ' Each instance gets a freshly generated UID, so instances sharing FORM_TYPE are still
        ' told apart by FormUniqueID.
        oFormCreationParams.UniqueID = VELLANIA.Common.AddOn.GenerateFormUID()
        Form = VELLANIA.Common.AddOn.sboApp.Forms.AddEx(oFormCreationParams)
    End Sub

    Public Sub Show()
        If Form IsNot Nothing Then
            Call Centra()
            'rende visibile la form
            Form.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Worked example: a 1000x800 desktop and a 400x400 form give Left = 300 and Top = (800-400)\4
    ''' = 100, which places the form higher than true centring (200). Integer division drops any
    ''' remainder.
    ''' </summary>
    Private Sub Centra()
        ' centra orizzontalmente
        Form.Left = (VELLANIA.Common.AddOn.sboApp.Desktop.Width - Form.Width) \ 2

        ' centra verticalmente, ma verso l'alto
        Form.Top = (VELLANIA.Common.AddOn.sboApp.Desktop.Height - Form.Height) \ 4
    End Sub

    ''' <summary>
    ''' Until this is called, the owner form is not blocked by the item handler.
    ''' </summary>
    Public Sub SetOwner(ByVal ownerUID As String)
        _OwnerUID = ownerUID
    End Sub

    Private Sub SetForm()
        'imposta riferimenti a controlli
        SetControls()

        'imposta I dati delle UDS e effettua la Bind
        SetUDSAndBind()

        'imposta i filtri per evento
        SetEventFilters()

        'aggiunge gli handler agli eventi
        AddHandlers()

        'disable di tutte le voci di menu
        Form.EnableMenu("1282", False) 'Aggiungi
        Form.EnableMenu("1281", False) 'Trova

        'Disable dei moduli
        Form.Settings.Enabled = False

    End Sub

    Private Sub SetControls()
        grdElenco = Form.Items.Item(UID_grdElenco).Specific
    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    Private Sub SetEventFilters()
        ' Registers all event types for this form type so that its events reach the add-on.
        ' RemoveFilters undoes this on unload.
        Call VELLANIA.Common.AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
    End Sub

    Private Sub RemoveFilters()
        Call VELLANIA.Common.AddOn.RemoveEventFilters(FORM_TYPE)
    End Sub

    Private Sub SetData()
        Try
            'carica gli attributi definiti
            Dim attributi As System.Collections.Generic.IList(Of BO.AttributoAllegato) = DAL.AttributoAllegatoDM.GetAll()

            ' Rows.Clear followed by Rows.Add(count) creates one empty row per attribute. Row i
            ' then gets the i-th attribute's code and description, so the grid keeps GetAll's
            ' order.
            With grdElenco.DataTable
                .Rows.Clear()
                .Rows.Add(attributi.Count)

                For i As Integer = 0 To attributi.Count - 1
                    .SetValue(UID_ColAttributo, i, attributi(i).Codice)
                    .SetValue(UID_ColDesAttributo, i, attributi(i).Descrizione)
                Next
            End With

        Catch ex As Exception
            VELLANIA.Common.Servizi.ServiziLog.LogException(ex)

            VELLANIA.Common.AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' While an owner is set, any item event on the owner form brings this picker to the front
        ' and sets BubbleEvent to False, which cancels the owner's action until the picker is
        ' closed.
        If _OwnerUID <> "" AndAlso pVal.FormUID = _OwnerUID Then
            'carica la form padre
            Form.Select()
            BubbleEvent = False
        End If

        If pVal.FormUID = Me.FormUniqueID Then
            If pVal.BeforeAction Then
                'before action = true
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            Case UID_grdElenco
                                ' Row -1 is the column header, so only a click on the Sel title
                                ' toggles all rows; ticking a single cell does not come here.
                                If pVal.ColUID = UID_ColSel AndAlso pVal.Row = -1 Then
                                    Manage_ColSel_Click()
                                End If
                            Case UID_cmdOk
                                Manage_cmdOK_Click()
                        End Select
                End Select
            Else
                'before action = false
                Select Case pVal.EventType
                    ' Removing the filters and handlers on unload stops a closed instance from
                    ' receiving further events.
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        'rimuove i filtri
                        Me.RemoveFilters()

                        'rimuove gli handler
                        Me.RemoveHandlers()

                    Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                        ' Column widths are recomputed after every resize so they fit the new grid
                        ' size.
                        grdElenco.AutoResizeColumns()
                End Select
            End If

        End If

    End Sub

#End Region

#Region "Gestione griglia"

    ''' <summary>
    ''' Acts as a toggle. If any row is "Y", every row is cleared; otherwise every row is ticked.
    ''' For rows N, Y, N the result is N, N, N, and a second click gives Y, Y, Y. On an empty grid
    ''' nothing changes.
    ''' </summary>
    Private Sub Manage_ColSel_Click()
        'seleziona tutto
        Dim tmpSel As Boolean = True

        Form.Freeze(True)

        Dim elenco As SAPbouiCOM.DataTable = grdElenco.DataTable

        For intRiga As Integer = 0 To elenco.Rows.Count - 1
            'se c'è anche uno selezionato, deseleziona tutto
            If elenco.GetValue(UID_ColSel, intRiga).ToString = "Y" Then
                tmpSel = False
                Exit For
            End If
        Next

        Call SelectAll(tmpSel)

        Form.Freeze(False)

    End Sub

    Private Sub SelectAll(ByVal sel As Boolean)
        'seleziona tutti gli elementi come richiesto

        Form.Freeze(True)

        Dim elenco As SAPbouiCOM.DataTable = grdElenco.DataTable

        For intRiga As Integer = 0 To elenco.Rows.Count - 1
            ' IIf returns Object, so ToString turns the chosen "Y" or "N" into the String that
            ' SetValue is given.
            elenco.SetValue(UID_ColSel, intRiga, IIf(sel, "Y", "N").ToString)
        Next

        Form.Freeze(False)

    End Sub

#End Region

#Region "Pulsanti"

    ''' <summary>
    ''' If validation fails, the form stays open and nothing is raised. The codes are read from the
    ''' grid before Close, and the event fires afterwards, so an exception thrown by a subscriber is
    ''' caught here and reported on the status bar, in the log and in a message box.
    ''' </summary>
    Private Sub Manage_cmdOK_Click()
        If ControllaDati() Then
            Try
                Dim selezionati() As String = GetSelezionati()

                Me.Close()

                'raise the event
                RaiseEvent AttributiScelti(selezionati, Me)
            Catch ex As Exception
                VELLANIA.Common.AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                VELLANIA.Common.Servizi.ServiziLog.LogException(ex)

                VELLANIA.Common.AddOn.sboApp.MessageBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stops at the first "Y". An empty grid or one with no ticks returns False after showing the
    ''' status bar error, so OK cannot succeed without a selection.
    ''' </summary>
    Private Function ControllaDati() As Boolean
        'controlla che almeno un attributo sia stato selezionato
        Dim trovato As Boolean

        With grdElenco.DataTable
            For intRiga As Integer = 0 To .Rows.Count - 1
                If .GetValue(UID_ColSel, intRiga).ToString = "Y" Then
                    'trovato
                    trovato = True
                    Exit For
                End If
            Next
        End With

        'se non ce n'è almeno uno, restituisce un errore
        If Not trovato Then
            VELLANIA.Common.AddOn.StatusBarMsg("Selezionare almeno un attributo.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Collects codes in row order. For example, rows A=Y, B=N, C=Y return {"A","C"}.
    ''' </summary>
    Private Function GetSelezionati() As String()
        'restituisce l'elenco di attributi selezionati
        Dim list As New System.Collections.Generic.List(Of String)

        With grdElenco.DataTable
            For intRiga As Integer = 0 To .Rows.Count - 1
                If .GetValue(UID_ColSel, intRiga).ToString = "Y" Then
                    list.Add(.GetValue(UID_ColAttributo, intRiga).ToString)
                End If
            Next
        End With

        Return list.ToArray
    End Function

    Public Sub Close()
        Form.Close()
    End Sub

#End Region

#End Region

End Class
