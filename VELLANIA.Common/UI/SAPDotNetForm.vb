' Hosts this Windows Forms control inside an SAP Business One form. LoadToSap starts a dedicated
' STA thread that creates a hidden SAP form, embeds the control in it, wires event filters and
' handlers, shows everything and then runs a message loop for the control. An AutoResetEvent lets
' the caller block until loading ends, successfully or not. Item events on the SAP form keep the
' control sized to the form's client area. On unload they remove the filters and handlers and end
' the message loop. Derived classes customise the form through CreateSAPForm, InitComponents,
' OnBeforeShow and OnAfterShow.
Imports VELLANIA.Common.Servizi

Namespace UI
    Partial Public Class SAPDotNetForm

        Protected applicationContext As System.Windows.Forms.ApplicationContext

        Protected autoFormPositionSupport As Boolean

        ''' <summary>
        ''' Set by Incorpora once loading ends, whether it succeeded or failed; LoadToSap and
        ''' WaitLoaded wait on it.
        ''' </summary>
        Protected barrier As System.Threading.AutoResetEvent

        ''' <summary>
        ''' Index of the window style value as used with the Win32 GetWindowLong and SetWindowLong
        ''' functions.
        ''' </summary>
        Protected Const GWL_STYLE As Integer = -16

        Protected _isLoading As Boolean

        Private ModeChanged As EventHandler

        Protected nonClientAreaHeightDiff As Integer

        Protected nonClientAreaWidthDiff As Integer

        Protected _sapForm As SAPbouiCOM.Form

        Protected sapFormPtr As IntPtr

        Protected sapFormType As String

        Protected sapFormUniqueId As String

        Protected _Titolo As String

        Private _loadVisible As Boolean

        Protected thread As System.Threading.Thread

        Public Overridable ReadOnly Property IsLoading As Boolean
            Get
                Return _isLoading
            End Get
        End Property

        Public Overridable ReadOnly Property SAPForm As SAPbouiCOM.Form
            Get
                Return _sapForm
            End Get
        End Property

        Private Sub New()
        End Sub

        Protected Sub New(autoFormPositionSupport As Boolean, type As String, uniqueId As String, titolo As String)
            ' The control is built on the caller's thread, but it is shown and resized from the
            ' thread started in LoadToSap and from event callbacks, so cross-thread checks are
            ' turned off.
            CheckForIllegalCrossThreadCalls = False
            barrier = New System.Threading.AutoResetEvent(False)
            Me.autoFormPositionSupport = autoFormPositionSupport
            sapFormType = type
            sapFormUniqueId = uniqueId
            _Titolo = titolo
        End Sub

        ''' <summary>
        ''' Closing the SAP form triggers its unload event, which runs FormClosed.
        ''' </summary>
        Public Overridable Sub Close()
            If _sapForm IsNot Nothing Then
                _sapForm.Close()
            End If
        End Sub

        Private Sub CreateForm()
            Dim creationParams As SAPbouiCOM.FormCreationParams = CType(AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)
            creationParams.FormType = "BRABENEX_AnteprimaStampa"
            creationParams.UniqueID = AddOn.GenerateFormUID()
            _sapForm = AddOn.sboApp.Forms.AddEx(creationParams)
            ' The title holds the UID only until Incorpora sets _Titolo after embedding.
            _sapForm.Title = _sapForm.UniqueID
        End Sub

        Protected Overridable Function CreateSAPForm() As SAPbouiCOM.Form
            CreateForm()
            ' Created hidden; Incorpora shows it at the end of loading only if LoadToSap was asked
            ' for a visible form.
            _sapForm.Visible = False
            Return _sapForm
        End Function

        ''' <summary>
        ''' Runs on the SAP form's unload and ends the message loop started in Incorpora, which lets
        ''' the loading thread finish. Clearing _sapForm first makes any later call do nothing, and
        ''' all errors are swallowed.
        ''' </summary>
        Protected Overridable Sub FormClosed()
            Try
                If _sapForm IsNot Nothing Then
                    RemoveHandlers()
                    _sapForm = Nothing
                    Try
                        Me.Visible = False
                    Catch ex As Exception
                    End Try
                    applicationContext.ExitThread()
                    thread = Nothing
                    GC.Collect()
                End If
            Catch ex As Exception
            End Try
        End Sub

        Protected Overridable Sub InitComponents()
        End Sub

        Public Overridable Sub LoadToSap()
            LoadToSap(True, True)
        End Sub

        ''' <summary>
        ''' With wait set to True the caller blocks until the control is shown or loading fails;
        ''' with False, WaitLoaded can be called later.
        ''' </summary>
        Public Overridable Sub LoadToSap(wait As Boolean, visible As Boolean)
            ' Reset first, so a signal left over from an earlier load cannot release the wait too
            ' early.
            barrier.Reset()
            _loadVisible = visible
            _isLoading = True
            thread = New System.Threading.Thread(AddressOf Incorpora)
            ' Windows Forms controls need a single-threaded apartment on the thread that runs
            ' them.
            thread.SetApartmentState(System.Threading.ApartmentState.STA)
            thread.Start()
            If wait Then
                barrier.WaitOne()
            End If
        End Sub

        Private Sub SetEventFilters()
            AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, sapFormType)
        End Sub

        Private Sub RemoveFilters()
            AddOn.RemoveEventFilters(sapFormType)
        End Sub

        Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
            ' Only after-action events of this SAP form are handled.
            If pVal.FormUID = _sapForm.UniqueID AndAlso Not pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                        FormClosed()
                    Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE
                        ResizeForm()
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Runs on the loading thread and stays there for the form's whole life: Application.Run
        ''' blocks until FormClosed calls ExitThread.
        ''' </summary>
        Private Sub Incorpora()
            Try
                _sapForm = CreateSAPForm()
                sapFormPtr = IntPtr.Zero
                ServiziWindows.Incorpora(_sapForm, Me, AddOn.sboApp.Desktop.Title)
                Me.Dock = DockStyle.Fill
                InitComponents()
                _sapForm.Title = _Titolo
                SetEventFilters()
                AddHandlers()
                ResizeForm()
                _sapForm.Visible = _loadVisible
                OnBeforeShow()
                Me.Show()
                OnAfterShow()
                applicationContext = New System.Windows.Forms.ApplicationContext()
                _isLoading = False
                ' The barrier is set before Application.Run because Run blocks; the caller is
                ' released as soon as the control is shown.
                barrier.Set()
                System.Windows.Forms.Application.Run(applicationContext)
            Catch ex As Exception
                ' On failure the error is shown and logged, and the barrier is still set so a
                ' waiting caller is not left blocked.
                AddOn.sboApp.MessageBox(ex.Message)
                ServiziLog.LogException(ex)
                _isLoading = False
                Try
                    barrier.Set()
                Catch ex2 As Exception
                End Try
            End Try
        End Sub

        Protected Overridable Sub OnAfterShow()
        End Sub

        Protected Overridable Sub OnBeforeShow()
        End Sub

        Private Sub ResizeForm()
            Try
                ' Makes the control match the SAP form's client area; any exception here is
                ' ignored.
                Me.Size = New System.Drawing.Size(_sapForm.ClientWidth, _sapForm.ClientHeight)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Polls every 200 ms instead of one wait because the event auto-resets. If LoadToSap
        ''' already consumed the signal with wait set to True, the loop still ends because
        ''' _isLoading is then False.
        ''' </summary>
        Public Sub WaitLoaded()
            While _isLoading
                barrier.WaitOne(200, True)
            End While
        End Sub

    End Class
End Namespace
