' Removes business partners the current user is not authorized for from the matrix of forms whose
' FormTypeEx appears in CflFormTypeList. On a matching FORM_LOAD the item event handler stores
' that form, its matrix and the BP column id from the list entry, then starts a 200 ms timer. On
' the next FORM_ACTIVATE it hides the matrix behind a bold wait label. Each timer tick compares
' the matrix row count with the previous tick; once the count stops changing,
' ReadMatrixSerializeMode deletes the unauthorized rows and restores the matrix. While _Working is
' set, closing the tracked form is cancelled, and each matching load overwrites the shared fields,
' so one form is tracked at a time.
Imports System.Linq
Imports System.Timers
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi

Partial Public Class CatchAutorBpCfl
    ''' <summary>
    ''' Item UID of the matrix that is read and filtered; HideWait also uses it to make the matrix
    ''' visible again.
    ''' </summary>
    Private Const UID_Matrix As String = "7"
    ''' <summary>
    ''' UID of the static label added over the matrix; adding it again on a form that already has it
    ''' fails, and ShowWait tolerates that.
    ''' </summary>
    Private Const UID_lblWait As String = "BRABENEX_WT"

#Region "Variables"

    ''' <summary>
    ''' Both are set on every matching FORM_LOAD: the form UID that the close guard compares
    ''' against, and the column ID searched for in the first matrix row.
    ''' </summary>
    Private UID_Form, UID_BpCol As String

    Private Form As SAPbouiCOM.Form

    ''' <summary>
    ''' The Elapsed handler disables this timer on entry and re-enables it only when another check
    ''' is needed, so ticks never overlap.
    ''' </summary>
    WithEvents _Timer1 As New Timers.Timer
    ''' <summary>
    ''' Row count from the previous tick; it is set to -1 before the timer starts, so the first tick
    ''' can never count as stable.
    ''' </summary>
    Private _LastRowCount As Integer
    ''' <summary>
    ''' True from a matching load until filtering ends or fails; while true, a close of the tracked
    ''' form is cancelled.
    ''' </summary>
    Private _Working As Boolean

    Private lblWaitItem As SAPbouiCOM.Item
    Private Mtx As SAPbouiCOM.Matrix
    Private MtxItem As SAPbouiCOM.Item

#End Region

#Region "Standard Methods"

    ''' <summary>
    ''' Registers the event handlers; a failure is logged and shown instead of being thrown.
    ''' </summary>
    Sub New()
        Try
            SetClass()
        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub
    Private Sub SetClass()
        AddHandlers()
    End Sub

#End Region

#Region "Common"

    Private Sub SetControls()
        MtxItem = Form.Items.Item(UID_Matrix)
        Mtx = Form.Items.Item(UID_Matrix).Specific
    End Sub

#End Region

    Private Sub SBO_Application_ItemEvent(FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        ' Static, so it keeps its value across calls and is shared by every form: set on a
        ' matching load and cleared after the wait UI is shown on the next activation.
        Static SetWait As Boolean
        Try
            If RingParams.AutorizzazioniBp.Abilitate AndAlso CurrentUser.RestrizioniBpAttive Then
                If pVal.BeforeAction Then
                    ' Keeps the form open until the timer has finished with its matrix.
                    If FormUID = UID_Form AndAlso pVal.EventType = SAPbouiCOM.BoEventTypes.et_FORM_CLOSE AndAlso _Working Then
                        BubbleEvent = False
                    End If
                Else
                    Select Case pVal.EventType
                        Case SAPbouiCOM.BoEventTypes.et_FORM_LOAD
                            Dim formTypeEx = pVal.FormTypeEx
                            ' Only the first matching entry supplies the BP column id.
                            Dim cfl = CflFormTypeList.Where(Function(x) x.FormType = formTypeEx)
                            If cfl.Count > 0 Then
                                SetWait = True
                                Form = sboApp.Forms.Item(FormUID)
                                UID_BpCol = cfl(0).CardCodeColId
                                UID_Form = FormUID

                                SetControls()
                                _LastRowCount = -1
                                _Working = True
                                _Timer1.Interval = 200
                                _Timer1.Enabled = True
                            End If
                        Case SAPbouiCOM.BoEventTypes.et_FORM_ACTIVATE
                            If SetWait Then
                                ShowWait()
                                SetWait = False
                            End If
                    End Select
                End If
            End If
        Catch ex As Exception
            StatusBarMsg("Errore durante controllo autorizzazioni BP.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Trace: counts 0, 12, 12 give -1→0 (Case 0 with last -1 just stores 0), 0→12 (no match,
    ''' stores 12), then 12 = 12, so filtering runs. Counts 0, 0 instead end with HideWait. Only the
    ''' first matching Case runs, so a count of 0 never reaches Case _LastRowCount.
    ''' </summary>
    Private Sub _Timer1_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _Timer1.Elapsed
        _Timer1.Enabled = False
        Try
            ' Realigns the label on every tick, so it follows size changes of the matrix.
            FormattalblWait()
            Dim RowCount As Integer = Mtx.RowCount
            Select Case RowCount
                Case 0
                    If _LastRowCount = 0 Then
                        HideWait()
                        _Working = False
                        Exit Sub
                    End If
                Case _LastRowCount
                    ReadMatrixSerializeMode(UID_Form)
                    _Working = False
                    Exit Sub
            End Select
            _LastRowCount = RowCount
            _Timer1.Enabled = True
        Catch ex As Exception
            _Working = False
            StatusBarMsg("Errore durante controllo autorizzazioni BP.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    Private Sub ReadMatrixSerializeMode(formUid As String)
        Dim IndexBpCol As Integer = -1
        Dim StartTime As Date = Date.Now
        ' Only this conversion is timed as the deserialization figure; the deletions are included
        ' in the total time.
        Dim NetMatrix As Common.XmlStructure.Matrix = ServiziMatrix.GetNetMatrix(Mtx)
        Dim DeserializeTime As TimeSpan = Date.Now.Subtract(StartTime)
        If NetMatrix.Rows.Length > 0 Then
            For i = 0 To NetMatrix.Rows(0).Columns.Count - 1
                If NetMatrix.Rows(0).Columns(i).ID = UID_BpCol Then
                    IndexBpCol = i
                    Exit For
                End If
            Next
            ' The column is missing, so every row is cleared rather than leaving rows unfiltered.
            If IndexBpCol = -1 Then
                Mtx.Clear()
                HideWait()
                StatusBarMsg("Impossibile applicare le restrizioni sui BP: colonna '" & UID_BpCol & "' non trovata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                Exit Sub
            End If
            Dim RemovedRows As Integer = 0
            With NetMatrix
                ' Goes from the last row back, so deleting matrix row i + 1 (the matrix is
                ' 1-based) does not shift the rows still to be checked: with 5 rows, deleting
                ' index 3 removes row 4 and leaves rows 1–3 in place.
                For i = .Rows.Length - 1 To 0 Step -1
                    If Not CurrentUser.IsBpAutorizzato(.Rows(i).Columns(IndexBpCol).Value) Then
                        Mtx.DeleteRow(i + 1)
                        RemovedRows += 1
                    End If
                Next
                Dim TotalTime As TimeSpan = Date.Now.Subtract(StartTime)
                HideWait()
                StatusBarMsg("Operazione completata. (Righe eliminate: " & RemovedRows.ToString & ", Tempo totale: " & TotalTime.ToString & ", Deserializzazione: " & DeserializeTime.ToString & ")", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End With
        Else
            'Non fa nulla. Add row.
        End If
    End Sub

    Private Sub ShowWait()
        StatusBarMsg("Applicazione restrizioni BP in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        MtxItem.Visible = False
        Try
            ' If the label already exists, Add throws and lblWaitItem keeps whatever item it
            ' referenced before.
            lblWaitItem = Form.Items.Add(UID_lblWait, SAPbouiCOM.BoFormItemTypes.it_STATIC)
        Catch ex As Exception
            'Non fa nulla, è già stata disegnata. Form Registerd
        End Try
        FormattalblWait()
        CType(lblWaitItem.Specific, SAPbouiCOM.StaticText).Caption = "Applicazione restrizioni BP in corso..."
    End Sub
    ''' <summary>
    ''' Looks both items up by UID on Form instead of using the cached items, then replaces the
    ''' long-lived wait message with an empty one.
    ''' </summary>
    Private Sub HideWait()
        Form.Items.Item(UID_Matrix).Visible = True
        Form.Items.Item(UID_lblWait).Visible = False
        StatusBarMsg("", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_None)
    End Sub

    ''' <summary>
    ''' Centers a 260×20 label on the matrix size: for a 500×300 matrix, Top = (300 - 20) \ 2 = 140
    ''' and Left = (500 - 260) \ 2 = 120. Integer division drops odd halves.
    ''' </summary>
    Private Sub FormattalblWait()
        If lblWaitItem Is Nothing Then Exit Sub
        With lblWaitItem
            .Height = 20
            .Width = 260
            .TextStyle = SAPbouiCOM.BoTextStyle.ts_BOLD
            .Top = (MtxItem.Height - .Height) \ 2
            .Left = (MtxItem.Width - .Width) \ 2
            .FontSize = 14
        End With
    End Sub
End Class
