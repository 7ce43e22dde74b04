' Hides the rows of a system form's matrix whose documents fall outside the account groupings the
' current user may see. The constructor binds to one form by UID. It decides once, from the first
' object type found in the matrix, whether restrictions apply at all. For that form only, the
' item-event handler marks work as pending on load and runs the filtering on the next activation,
' and it refuses to close the form until the filtering ends. Filtering reads the matrix into
' memory, asks DocumentoDM which of its documents pass the user's grouping codes, and deletes
' every other row.
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports VELLANIA.Common
Imports VELLANIA.Common.AddOn
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL

Partial Public Class CatchAutorUtenteRaggrPianoConti

#Region "Costanti"

    Private Const UID_Matrix As String = "3"
    Const UID_lblWait = "BRABENEX_RC"
    ''' <summary>
    ''' Column positions used both in the in-memory rows and in Mtx.Columns.Item: 3 holds the object
    ''' type and 1 the document entry.
    ''' </summary>
    Const UID_ColObjType As Integer = 3
    Const UID_ColDocEntry As Integer = 1

#End Region

#Region "Private"

    Private Form As SAPbouiCOM.Form
    Private FormUniqueID As String

    Private Working As Boolean
    ''' <summary>
    ''' Computed once in the constructor; when False, this instance never filters rows or blocks
    ''' closing.
    ''' </summary>
    Private RestrizioneDaApplicare As Boolean

    Private lblWaitItem As SAPbouiCOM.Item
    Private Mtx As SAPbouiCOM.Matrix
    Private MtxItem As SAPbouiCOM.Item

#End Region

    Public Sub New(ByVal formUID As String)
        Try
            FormUniqueID = formUID
            Form = sboApp.Forms.Item(FormUniqueID)
            Form.Freeze(True)
            SetClass()
            RestrizioneDaApplicare = GetRestrizioniDaApplicare()
            Form.Freeze(False)

        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox("Errore durante il caricamento." + ex.ToString)
        End Try
    End Sub

    Private Sub SetClass()
        SetControls()
        AddHandlers()
    End Sub

    Private Sub SetControls()
        MtxItem = Form.Items.Item(UID_Matrix)
        Mtx = Form.Items.Item(UID_Matrix).Specific
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As ItemEvent, ByRef BubbleEvent As Boolean)
        ' Static local, kept across events of this instance: set on load and cleared after the
        ' first activation, so filtering runs once.
        Static DaElaborare As Boolean
        Try
            If Not pVal.FormUID = FormUniqueID Then Exit Sub
            ' Both the user's setting and the constructor's decision must hold; otherwise every
            ' event passes through untouched.
            If CurrentUser.RestrizioniRaggruppamentoContiAttive And RestrizioneDaApplicare Then
                If pVal.BeforeAction Then
                    If pVal.EventType = BoEventTypes.et_FORM_CLOSE Then
                        If Working Then
                            BubbleEvent = False
                        End If
                    End If
                Else


                    Select Case pVal.EventType
                        Case BoEventTypes.et_FORM_LOAD
                            DaElaborare = True
                            Working = True
                        Case BoEventTypes.et_FORM_ACTIVATE
                            If DaElaborare Then
                                Try
                                    ShowWait()
                                    ApplicaRestrizioni()
                                    HideWait()
                                Finally
                                    DaElaborare = False
                                    Working = False
                                End Try
                            End If
                        Case Else

                    End Select

                End If
            End If
        Catch ex As Exception
            StatusBarMsg("Errore durante applicazione restrizioni conti.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.Message)
        End Try
    End Sub

    Private Sub ApplicaRestrizioni()
        Dim dtStart As DateTime = DateTime.Now
        Dim RigheEliminate As Integer = 0
        Dim MNet As XmlStructure.Matrix = ServiziMatrix.GetNetMatrix(Mtx)
        Dim dtDeserialization As TimeSpan = DateTime.Now.Subtract(dtStart)
        ' FiltroAggiuntivo receives every document in the matrix and the user's allowed grouping
        ' codes; only rows whose object type and entry appear in its result are kept.
        Dim Docs = DocumentoDM.FiltroAggiuntivo(GetDocsInMatrix(MNet), CurrentUser.CodiciRaggruppamentoContiConsentiti, Nothing, Nothing)
        Dim Righe = MNet.Rows
        ' Backward loop so deletions do not shift rows still to be checked; i + 1 converts the
        ' 0-based array index to the 1-based matrix row.
        For i As Integer = MNet.Rows.Length - 1 To 0 Step -1
            If Not DocPresenteInMatrix(Docs, Righe(i).Columns(UID_ColObjType).Value, Righe(i).Columns(UID_ColDocEntry).Value) Then
                Mtx.DeleteRow(i + 1)
                RigheEliminate = RigheEliminate + 1
            End If
        Next
        Dim dtTotal As TimeSpan = DateTime.Now.Subtract(dtStart)
        StatusBarMsg("Operazione completata. (Righe eliminate: " & RigheEliminate.ToString & ", Tempo totale: " & dtTotal.ToString & ", Deserializzazione: " & dtDeserialization.ToString & ")", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)
    End Sub

    ''' <summary>
    ''' One Documento per row, duplicates included, built from the object type and document entry
    ''' columns.
    ''' </summary>
    Private Function GetDocsInMatrix(ByVal mtx As XmlStructure.Matrix) As IList(Of Documento)
        Return (From riga In mtx.Rows
                Select New Documento(riga.Columns(UID_ColObjType).Value, riga.Columns(UID_ColDocEntry).Value)).ToList
    End Function

    Private Function DocPresenteInMatrix(ByVal docs As IEnumerable(Of Documento), ByVal objType As String, ByVal docEntry As Integer) As Boolean
        ' Linear search over the filtered list; a match needs both the object type and the entry
        ' to be equal, so the same entry under another type does not count.
        If (From d In docs Where (d.ObjectType = objType And d.DocEntry = docEntry)).FirstOrDefault Is Nothing Then Return False
        Return True
    End Function

    Private Sub ShowWait()
        ServiziFormSistema.ShowMatrixWaitLabel(Form, UID_lblWait, MtxItem, "Applicazione restrizione conti in corso...")
    End Sub

    Private Sub HideWait()
        ServiziFormSistema.HideMatrixWaitLabel(Form, UID_lblWait, UID_Matrix)
    End Sub

    Private Function GetRestrizioniDaApplicare() As Boolean
        Dim prima = ""
        With Mtx
            ' Scans rows from 1 up to the first non-empty object type cell; rows with an empty
            ' type are skipped.
            For i = 1 To .RowCount
                prima = DirectCast(.Columns.Item(UID_ColObjType).Cells.Item(i).Specific, EditText).Value
                If prima.Length > 0 Then Exit For
            Next
        End With
        If prima.Length = 0 Then Return False 'Non c'è ancora nessuna riga
        ' Purchase orders, delivery notes and returns stay unrestricted, and any other object type
        ' turns filtering on. Example: if the first filled cell holds the purchase order type,
        ' this form is never filtered.
        Select Case prima
            Case ObjectType.oPurchaseOrders, ObjectType.oPurchaseDeliveryNotes, ObjectType.oPurchaseReturns
                Return False
            Case Else
                Return True
        End Select
    End Function

#Region "Overridden"

#End Region

End Class
