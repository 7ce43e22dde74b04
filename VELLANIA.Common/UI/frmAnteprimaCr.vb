' Older report preview that runs a Crystal viewer UserControl embedded in an SAP Business One
' form, on its own STA thread with a message loop. The constructor starts ManageNew on that
' thread. ManageNew creates the form, binds the report, counts its pages and hands the form and
' this control to ServiziWindows.Incorpora. It then signals _PagesReady and blocks in
' Application.Run. TotalPages waits on that signal. When the form unloads, filters and handlers
' are removed and the message loop ends.
Namespace UI

#Region " FRMANTEPRIMACR.VB "

<Obsolete()>
Partial Public Class frmAnteprimaCr
    Inherits System.Windows.Forms.UserControl

#Region " CLASS MEMBERS "

	Private FORM_TYPE As String = "BRABENEX_AnteprimaStampa"

	Private Form As SAPbouiCOM.Form
	Private FormUniqueID As String

	Private _TotalPages As Integer
	''' <summary>
	''' Starts unsignalled and is set on both the success and error paths of ManageNew, so
	''' TotalPages never waits on a thread that has already finished.
	''' </summary>
	Private _PagesReady As New System.Threading.ManualResetEvent(False)
	Private _Titolo As String
    Private _Rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument

	Private Ac As System.Windows.Forms.ApplicationContext
	Private ThisThread As System.Threading.Thread

#End Region

#Region " CLASS EVENTS "

    Sub New(ByVal titolo As String, rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Titolo = titolo
        _Rpt = rpt
        Me.Dock = DockStyle.Fill

		ThisThread = New System.Threading.Thread(AddressOf Me.ManageNew)
		' Windows Forms controls require a single-threaded apartment, and this must be set before
		' Start.
		ThisThread.SetApartmentState(System.Threading.ApartmentState.STA)
		ThisThread.Start()

	End Sub

#End Region

	Private Sub ManageNew()

		Try

			CreateForm()

			Form.Freeze(True)
			FormUniqueID = Form.UniqueID
			SetForm()
			' The signal comes after SetForm, which counts the pages inside Incorpora, so a
			' waiting reader sees the final count.
			_PagesReady.Set()
			Form.Freeze(False)

            AddOn.StatusBarMsg(String.Empty, SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)

			' Creazione normale del padre....
			Ac = New System.Windows.Forms.ApplicationContext()
			' Blocks this thread until CloseThread calls Ac.ExitThread.
			System.Windows.Forms.Application.Run(Ac)

		Catch ex As Exception

            ' Releases any TotalPages caller, which then receives the default count of 0.
            _PagesReady.Set()
            Servizi.ServiziLog.LogException(ex)

			' COM error -10 is only logged. Any other error is also shown to the user in a message
			' box.
			If Not TypeOf ex Is System.Runtime.InteropServices.COMException OrElse CType(ex, System.Runtime.InteropServices.COMException).ErrorCode <> -10 Then
                AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString()), 1, "Ok")
            End If

        End Try

    End Sub

    Public ReadOnly Property TotalPages() As Integer
        Get
            _PagesReady.WaitOne()
            Return _TotalPages
        End Get
    End Property


#Region " CREATE FORM "


    Private Sub CreateForm()
        Dim creationParams As SAPbouiCOM.FormCreationParams = AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        creationParams.FormType = FORM_TYPE
        creationParams.UniqueID = AddOn.GenerateFormUID()
        Me.Form = AddOn.sboApp.Forms.AddEx(creationParams)
        ' This placeholder title is replaced with _Titolo in Incorpora.
        Me.Form.Title = Me.Form.UniqueID

    End Sub

    Public Sub ShowForm()

        If Not Form Is Nothing Then
            Form.Visible = True
        End If

    End Sub

    Private Sub SetForm()

		SetControls()
		SetEventFilters()
		AddHandlers()

		' Disabilito menu Creazione Nuova riga tabella e Cancella riga tabella
		Form.EnableMenu("1282", False)
		Form.EnableMenu("1281", False)
		Form.Settings.Enabled = False

		Incorpora()
	End Sub

	Private Sub SetControls()

	End Sub

	Private Sub SetEventFilters()
        AddOn.AddEventFilter(SAPbouiCOM.BoEventTypes.et_ALL_EVENTS, FORM_TYPE)
	End Sub

	Private Sub RemoveFilters()
        AddOn.RemoveEventFilters(FORM_TYPE)
	End Sub

	Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

		' Only after-action events for this form's UID are handled. Before-action events always
		' bubble through untouched.
		If (pVal.FormUID = FormUniqueID AndAlso Not pVal.BeforeAction) Then
			Select Case pVal.EventType

				Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD

					RemoveFilters()
					RemoveHandlers()
					' Ending the message loop lets ManageNew return, which ends the thread.
					CloseThread()

				Case SAPbouiCOM.BoEventTypes.et_FORM_RESIZE

					ResizeForm()

			End Select

		End If

	End Sub

	Public Sub Close()
        Form.Close()
	End Sub

#End Region


	Private Sub Incorpora()

        Crv.ReportSource = _Rpt

		' Last-page trick: a 5-page report leaves _TotalPages at 5 before the viewer returns to
		' page 1.
		Crv.ShowLastPage()
		_TotalPages = Crv.GetCurrentPageNumber
		Crv.ShowFirstPage()

		ServiziWindows.Incorpora(Form, Me, AddOn.sboApp.Desktop.Title)

		Form.Title = _Titolo

		Me.Controls.Add(Crv)

		ResizeForm()

		Form.Visible = True

	End Sub

	Private Sub ResizeForm()

		' Resize errors are ignored, so a resize during setup or teardown cannot break the event
		' loop.
		Try

			Crv.Location = New Drawing.Point(0, 0)
			Crv.Size = New Drawing.Size(Form.ClientWidth, Form.ClientHeight)

		Catch ex As Exception

		End Try

	End Sub

	Private Sub CloseThread()

		Try
            ' If setup failed before Ac was created, the exception from calling ExitThread on
            ' Nothing is swallowed here.
            Ac.ExitThread()
			ThisThread = Nothing
			GC.Collect()
		Catch ex As Exception
		End Try

	End Sub

End Class

#End Region

End Namespace
