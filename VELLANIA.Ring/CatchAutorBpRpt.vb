' Removes from a report form's matrix every row whose business partner the current user is not
' authorised to see. The item-event handler acts only when BP authorisations are enabled and the
' user has restrictions. After a form loads, it looks up the form type in RptFormTypeList to learn
' the matrix UID and card code column, and stores the form and its controls in fields. Filtering
' waits for the first activation after that load and runs behind a wait label, and the form cannot
' be closed while it is pending. Every matching load overwrites these fields, so one instance
' follows only the most recently loaded report.
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.BO

Partial Public Class CatchAutorBpRpt

#Region "Costanti"

    ''' <summary>
    ''' Not a constant: filled from the matching RptFormTypeList entry on each form load, together
    ''' with UID_BpCol.
    ''' </summary>
    Private UID_Matrix As String
    Const UID_lblWait = "BRABENEX_WT"

#End Region

#Region "Private"

    Private UID_Form As String
    Private UID_BpCol As String 'Questa mtx è virtuale e non ha headers fissi

    Private Form As SAPbouiCOM.Form

    ''' <summary>
    ''' True from load until the filtering ends; while it is set, a close request for the form is
    ''' cancelled.
    ''' </summary>
    Private _Working As Boolean

    Private lblWaitItem As SAPbouiCOM.Item
    Private Mtx As SAPbouiCOM.Matrix
    Private MtxItem As SAPbouiCOM.Item

#End Region

    Public Sub New()
        Try
            SetClass()
        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." + ex.ToString)
        End Try
    End Sub

    Private Sub SetClass()
        AddHandlers()
    End Sub

    Private Sub SetControls()
        MtxItem = Form.Items.Item(UID_Matrix)
        Mtx = Form.Items.Item(UID_Matrix).Specific
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As ItemEvent, ByRef BubbleEvent As Boolean)
        ' Static local, so it survives between events: set on load and cleared after the first
        ' activation, so the filtering runs once per loaded form.
        Static DaElaborare As Boolean
        Try
            ' These checks come first, so with authorisations off or no restrictions for the user,
            ' no event is handled, not even the close block.
            If Not RingParams.AutorizzazioniBp.Abilitate Then Exit Sub
            If Not CurrentUser.RestrizioniBpAttive Then Exit Sub
            If pVal.BeforeAction Then
                If FormUID = UID_Form Then
                    If pVal.EventType = BoEventTypes.et_FORM_CLOSE Then
                        If _Working Then
                            BubbleEvent = False
                        End If
                    End If
                End If
            Else
                Select Case pVal.EventType
                    Case BoEventTypes.et_FORM_LOAD

                        Dim FormTypeEx = pVal.FormTypeEx
                        ' A form type with no entry is ignored; when several entries match, only
                        ' the first is used.
                        Dim Rpts = From rpt In RptFormTypeList Where rpt.FormType = FormTypeEx
                        If Rpts.Count <= 0 Then Exit Sub
                        UID_Matrix = Rpts(0).GridItemUID
                        UID_BpCol = Rpts(0).CardCodeColId
                        Form = sboApp.Forms.Item(FormUID)
                        UID_Form = FormUID
                        SetControls()
                        DaElaborare = True
                        _Working = True
                    Case BoEventTypes.et_FORM_ACTIVATE
                        If Not pVal.BeforeAction AndAlso DaElaborare Then
                            ShowWait()
                            Try
                                ReadMatrixSerializeMode(UID_Form)
                                HideWait()
                            Finally
                                DaElaborare = False
                                _Working = False
                            End Try

                        End If
                    Case Else

                End Select
            End If
        Catch ex As Exception
            StatusBarMsg("Errore durante controllo autorizzazioni BP.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    Private Sub ReadMatrixSerializeMode(ByVal formUid As String)
        Dim dtStart As DateTime = DateTime.Now
        ' The matrix is read once into an in-memory structure; dtDeserialization times only this
        ' step and is shown in the status bar.
        Dim MNet As XmlStructure.Matrix = ServiziMatrix.GetNetMatrix(Mtx)
        Dim dtDeserialization As TimeSpan = DateTime.Now.Subtract(dtStart)
        Dim RigheEliminate As Integer = 0
        Dim Righe = MNet.Rows
        ' Rows are walked from last to first so deleting a row does not shift rows still to be
        ' checked, and i + 1 turns the 0-based array index into the 1-based matrix row. Example:
        ' with 3 rows, i = 2 deletes row 3 first.
        For i As Integer = MNet.Rows.Length - 1 To 0 Step -1
            If Not CurrentUser.IsBpAutorizzato(Righe(i).Columns(UID_BpCol).Value) Then
                Mtx.DeleteRow(i + 1)
                RigheEliminate = RigheEliminate + 1
            End If
        Next
        Dim dtTotal As TimeSpan = DateTime.Now.Subtract(dtStart)
        StatusBarMsg("Operazione completata. (Righe eliminate: " & RigheEliminate.ToString & ", Tempo totale: " & dtTotal.ToString & ", Deserializzazione: " & dtDeserialization.ToString & ")", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
    End Sub

    ''' <summary>
    ''' Hides the matrix while rows are deleted and shows a bold label in its place; HideWait
    ''' reverses both.
    ''' </summary>
    Private Sub ShowWait()
        StatusBarMsg("Applicazione restrizioni Bp in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)
        MtxItem.Visible = False
        Try
            ' If Add throws, the error is swallowed and lblWaitItem keeps whatever it held before.
            lblWaitItem = Form.Items.Add(UID_lblWait, BoFormItemTypes.it_STATIC)
        Catch ex As Exception

        End Try
        With lblWaitItem
            .Height = 20
            .Width = 260
            .TextStyle = BoTextStyle.ts_BOLD
            ' Centres the label on the matrix size: height 300 and width 500 give Top = (300 - 20)
            ' \ 2 = 140 and Left = (500 - 260) \ 2 = 120.
            .Top = (MtxItem.Height - .Height) \ 2
            .Left = (MtxItem.Width - .Width) \ 2
            .FontSize = 14
        End With
        DirectCast(lblWaitItem.Specific, StaticText).Caption = "Applicazione restrizioni BP in corso..."
    End Sub

    Private Sub HideWait()
        Form.Items.Item(UID_Matrix).Visible = True
        Form.Items.Item(UID_lblWait).Visible = False
    End Sub

#Region "Overridden"

#End Region

End Class
