' Shows the archived attachments of one document, identified by an object type and a DocEntry, in
' a grid and lets the user edit, open and delete them. The constructor creates the form from an
' XML resource, fills the attribute combo column, then loads the rows through DAL.ArchiviazioneDM;
' the grid is reloaded again on every form activation. Right-clicking a row adds a menu entry that
' opens the file and enables menu 1293, and choosing 1293 queues that row in _ListaEliminati.
' Pressing OK in update mode validates the descriptions, then Salva deletes the queued rows and
' writes every grid row back.
Imports VELLANIA.Common

Partial Public Class frmDocumentiAllegati

#Region "Costanti"

    '---UID Controlli
    Private Const UID_grdDoc As String = "grdDoc"
    Private Const UID_cmdNuovo As String = "cmdNuovo"

    '---uid Colonne
    Private Const UID_ColDescrizione As String = "Descrizion"
    ''' <summary>
    ''' These UIDs must match the column UIDs of grdDoc's DataTable, since SetData, ControllaDati,
    ''' Salva and the menu handler all read and write cells by them.
    ''' </summary>
    Private Const UID_ColNomeFile As String = "NomeFile"
    Private Const UID_ColDocProg As String = "DocProg"
    Private Const UID_ColAttributo As String = "CodAttrib"

    '---Tipo della form
    Private FORM_TYPE As String = String.Format("{0}_DocumentiAllegati", "BRABENEX")

    '---uid standard
    Private Const UID_cmdOK As String = "1"

#End Region

#Region "Variabili"

    Private grdDoc As SAPbouiCOM.Grid

    '---Form attiva o collegata
    Private Form As SAPbouiCOM.Form

    '---Uid della form
    Private FormUniqueID As String

    '---Documento da cui è stata aperta la form
    Private _ObjectType As String
    ''' <summary>
    ''' _ObjectType and _DocEntry are set once in the constructor and reused for each reload, for
    ''' the new-attachment form and for every DocArcAllegato built for deletion or update.
    ''' </summary>
    Private _DocEntry As Integer

    '---Documenti Archiviati eliminati dalla sessione
    Private _ListaEliminati As New List(Of BO.DocArcAllegato)

#End Region

#Region "Proprietà"

#End Region

#Region "Metodi pubblici"

    ''' <summary>
    ''' Order matters: Form must exist before its UID is stored and grdDoc is fetched in SetForm,
    ''' and grdDoc must be set before the combo values and rows are loaded. Any exception is logged
    ''' and shown instead of rethrown, so the caller still receives an instance.
    ''' </summary>
    Public Sub New(objectType As String, docEntry As Integer)
        _ObjectType = objectType
        _DocEntry = docEntry
        Try
            CreateForm()
            Form.Freeze(True)
            FormUniqueID = Form.UniqueID
            SetForm()

            ' The attribute column's valid values are added once, here, before SetData writes
            ' attribute codes into it; later reloads reuse them.
            LoadComboColonnaAttributo()

            SetData(_ObjectType, _DocEntry)
            Form.Freeze(False)
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString), 1, "Ok")
        End Try
    End Sub

    ''' <summary>
    ''' Crea la form
    ''' </summary>
    Private Sub CreateForm()
        Dim oCreationPackage As SAPbouiCOM.FormCreationParams
        ' The form type, the XML layout passed through EnableAdaptFontSizeInFormXmlData and a
        ' unique ID from AddOn.GenerateFormUID are set on the creation params before AddEx creates
        ' the form.
        oCreationPackage = CType(AddOn.sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams), SAPbouiCOM.FormCreationParams)
        oCreationPackage.FormType = FORM_TYPE
        oCreationPackage.XmlData = UI.UiUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.DocumentiAllegati)
        oCreationPackage.UniqueID = AddOn.GenerateFormUID()
        Form = AddOn.sboApp.Forms.AddEx(oCreationPackage)
    End Sub

    ''' <summary>
    ''' Mostra la form
    ''' </summary>
    Public Sub Show()
        If Form IsNot Nothing Then
            Form.Visible = True
        End If
    End Sub

#End Region

#Region "Metodi privati"

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()

        ' Menus 1282 and 1281 are disabled for this form only, and its user settings are switched
        ' off.
        Form.EnableMenu("1282", False)
        Form.EnableMenu("1281", False)

        Form.Settings.Enabled = False
    End Sub

    Private Sub SetControls()
        grdDoc = CType(Me.Form.Items.Item(UID_grdDoc).Specific, SAPbouiCOM.Grid)
    End Sub

    Private Sub SetUDSAndBind()

    End Sub

    Private Sub SetData(objectType As String, docEntry As Integer)
        Try
            Form.Freeze(True)

            ' Rows always come from the database, so any unsaved edit in the grid is replaced by
            ' the stored values.
            Dim listaAllegati As List(Of BO.DocArcAllegato) = DAL.ArchiviazioneDM.CaricaAllegati(objectType, docEntry)

            Dim dt As SAPbouiCOM.DataTable = grdDoc.DataTable

            ' The table is emptied and then grown in one call to the list count, so grid row i
            ' corresponds to list item i in the loop below.
            dt.Rows.Clear()

            ' aggiunta delle righe necessarie
            dt.Rows.Add(listaAllegati.Count)

            For i As Integer = 0 To listaAllegati.Count - 1
                dt.SetValue(UID_ColDescrizione, i, listaAllegati(i).Descrizione)
                dt.SetValue(UID_ColNomeFile, i, listaAllegati(i).NomeCompletoFile)
                dt.SetValue(UID_ColDocProg, i, listaAllegati(i).DocProg)
                dt.SetValue(UID_ColAttributo, i, listaAllegati(i).CodiceAttributo)
            Next

            dt = Nothing
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString, 1, "Ok")
        Finally
            ' The Finally unfreezes the form even when loading throws, so the form is redrawn
            ' either way.
            Form.Freeze(False)
        End Try
    End Sub

    Private Sub LoadComboColonnaAttributo()
        Try
            Dim listaAttributi As IList(Of BO.AttributoAllegato) = DAL.AttributoAllegatoDM.GetAll
            ' The combo shows descriptions while each cell stores the attribute code, which is
            ' what Salva reads back as CodiceAttributo.
            Dim columnOnj As SAPbouiCOM.ComboBoxColumn = CType(grdDoc.Columns.Item(UID_ColAttributo), SAPbouiCOM.ComboBoxColumn)
            columnOnj.DisplayType = SAPbouiCOM.BoComboDisplayType.cdt_Description
            For Each att As BO.AttributoAllegato In listaAttributi
                columnOnj.ValidValues.Add(att.Codice, att.Descrizione)
            Next
        Catch ex As Exception
            Common.Servizi.ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString, 1, "Ok")
        End Try
    End Sub

#End Region

#Region "Eventi"

    ''' <summary>
    ''' The custom entry exists only while a data row is right-clicked: the before phase on a row
    ''' other than -1 adds it under menu 1280 at position 1, enables menu 1293 and makes the clicked
    ''' row the only selected one, so the menu handler reads that row. Any other right-click event
    ''' on this form, including the after phase, removes the entry if present and disables 1293.
    ''' </summary>
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If (eventInfo.FormUID = FormUniqueID) Then
            Try
                If eventInfo.BeforeAction AndAlso eventInfo.ItemUID = UID_grdDoc AndAlso eventInfo.Row <> -1 Then
                    AddOn.sboApp.Menus.Item("1280").SubMenus.Add(mdlCostantiUtente.UID_MY_MENU_ARCHVISDOC2, "Visualizza allegato", SAPbouiCOM.BoMenuType.mt_STRING, 1)
                    Form.EnableMenu("1293", True)
                    grdDoc.Rows.SelectedRows.Clear()
                    grdDoc.Rows.SelectedRows.Add(eventInfo.Row)
                Else
                    If AddOn.sboApp.Menus.Exists(mdlCostantiUtente.UID_MY_MENU_ARCHVISDOC2) Then
                        AddOn.sboApp.Menus.RemoveEx(mdlCostantiUtente.UID_MY_MENU_ARCHVISDOC2)
                    End If
                    Form.EnableMenu("1293", False)
                End If
            Catch ex As Exception
                Common.Servizi.ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString, 1, "Ok")
            End Try
        End If
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        ' Static keeps the row index from the before phase, which records it, to the after phase,
        ' which uses it; -1 means no row was selected. Example: with row 2 selected, the before
        ' phase stores 2 and the after phase reads the cells of row 2.
        Static rigaSelezionata As Integer = -1
        ' The check uses Form.Selected rather than a form UID, so menu events are handled only
        ' while this form is the selected one.
        If Form.Selected Then
            Try
                If pVal.BeforeAction Then
                    If Me.grdDoc.Rows.SelectedRows.Count > 0 Then
                        rigaSelezionata = Me.grdDoc.Rows.SelectedRows.Item(0, SAPbouiCOM.BoOrderType.ot_RowOrder)
                    Else
                        rigaSelezionata = -1
                    End If
                Else
                    Select Case pVal.MenuUID
                        Case mdlCostantiUtente.UID_MY_MENU_ARCHVISDOC2
                            Dim filename As String = Me.grdDoc.DataTable.GetValue(UID_ColNomeFile, rigaSelezionata).ToString
                            Try
                                ' Process.Start hands the stored full path to the operating system
                                ' to open; a failure is logged and reported with the file name.
                                Process.Start(filename)
                            Catch ex As Exception
                                Common.Servizi.ServiziLog.LogException(ex)
                                AddOn.sboApp.MessageBox("Errore durante l'apertura del file " & filename, 1, "Ok")
                            End Try
                        Case "1293"
                            ' Only the keys, file name and description are copied, CodiceAttributo
                            ' stays unset; the database deletion waits until Salva.
                            Dim docAllegato As New BO.DocArcAllegato
                            docAllegato.ObjectType = _ObjectType
                            docAllegato.DocEntry = _DocEntry

                            docAllegato.DocProg = grdDoc.DataTable.GetValue(UID_ColDocProg, rigaSelezionata)
                            docAllegato.NomeCompletoFile = grdDoc.DataTable.GetValue(UID_ColNomeFile, rigaSelezionata).ToString
                            docAllegato.Descrizione = grdDoc.DataTable.GetValue(UID_ColDescrizione, rigaSelezionata).ToString

                            _ListaEliminati.Add(docAllegato)
                    End Select
                End If
            Catch ex As Exception
                Common.Servizi.ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString, 1, "Ok")
            End Try
        End If
    End Sub

    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            If pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_ITEM_PRESSED
                        Select Case pVal.ItemUID
                            ' Handled in the before phase, while Form.Mode still shows update
                            ' mode. BubbleEvent is set to False when validation or the save
                            ' fails, so standard processing stops.
                            Case UID_cmdOK
                                If Not Manage_cmdOK_Click() Then BubbleEvent = False
                            Case UID_cmdNuovo
                                Manage_cmdNuovo_Click()
                        End Select
                End Select
            Else
                Select Case pVal.EventType
                    Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()
                    Case SAPbouiCOM.BoEventTypes.et_FORM_ACTIVATE
                        ' Each activation reloads the grid from the database, so attachments added
                        ' elsewhere for this document appear when the user returns;
                        ' _ListaEliminati is left untouched.
                        SetData(_ObjectType, _DocEntry)
                End Select
            End If
        End If
    End Sub

    Private Sub Manage_cmdNuovo_Click()
        Dim newForm As New frmNuovoDocAllegato(_ObjectType, _DocEntry)
        newForm.Show()
    End Sub

    ''' <returns>False se la validazione o il salvataggio falliscono, True altrimenti</returns>
    Private Function Manage_cmdOK_Click() As Boolean
        ' Only update mode does any work; in any other mode the method returns True and the press
        ' continues normally.
        Select Case Form.Mode
            Case SAPbouiCOM.BoFormMode.fm_UPDATE_MODE
                AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
                ' A validation failure returns before anything is written, so the deletion queue
                ' and the grid stay as they are.
                If Not ControllaDati() Then Return False
                Try
                    Salva()
                    AddOn.StatusBarMsg("Operazione terminata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                Catch ex As Exception
                    AddOn.StatusBarMsg("Errore durante l'operazione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                    Common.Servizi.ServiziLog.LogException(ex)
                    AddOn.sboApp.MessageBox(ex.ToString, 1, "Ok")
                    ' After a failed save the grid is reloaded from the database, discarding
                    ' unsaved edits, and False cancels the press.
                    SetData(_ObjectType, _DocEntry)
                    Return False
                End Try
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Effettua la validazione prima di effettuare le fasi successive.
    ''' </summary>
    ''' <returns>True se i dati sono validi, False altrimenti</returns>
    Private Function ControllaDati() As Boolean
        ' Stops at the first row whose description is blank after trimming and clicks that cell to
        ' move the cursor there; an empty grid passes.
        For i As Integer = 0 To grdDoc.DataTable.Rows.Count - 1
            If grdDoc.DataTable.GetValue(UID_ColDescrizione, i).ToString.Trim = "" Then
                AddOn.StatusBarMsg("Inserire la descrizione.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Error)
                grdDoc.Columns.Item(UID_ColDescrizione).Click(i)
                Return False
            End If
        Next
        Return True
    End Function

    Private Sub Salva()
        ' Queued deletions run before the updates. The list is cleared only after every deletion
        ' succeeds, so if one throws, the exception reaches Manage_cmdOK_Click with all entries,
        ' including any already deleted, still queued.
        For Each att As BO.DocArcAllegato In _ListaEliminati
            DAL.ArchiviazioneDM.EliminaAllegato(att)
        Next
        _ListaEliminati.Clear()

        ' Every row left in the grid is written back with all four columns, whether or not it was
        ' edited.
        For i As Integer = 0 To grdDoc.DataTable.Rows.Count - 1
            Dim docAllegato As New BO.DocArcAllegato
            docAllegato.ObjectType = _ObjectType
            docAllegato.DocEntry = _DocEntry

            docAllegato.DocProg = grdDoc.DataTable.GetValue(UID_ColDocProg, i)
            docAllegato.NomeCompletoFile = grdDoc.DataTable.GetValue(UID_ColNomeFile, i).ToString
            docAllegato.Descrizione = grdDoc.DataTable.GetValue(UID_ColDescrizione, i).ToString
            docAllegato.CodiceAttributo = grdDoc.DataTable.GetValue(UID_ColAttributo, i).ToString

            DAL.ArchiviazioneDM.AggiornaAllegato(docAllegato)
        Next
    End Sub

    Public Sub Close()
        Form.Close()
    End Sub

#End Region
End Class
