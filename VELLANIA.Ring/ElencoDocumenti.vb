' Two SAP Business One forms, each built from an XML resource. frmElencoDocumenti shows a
' read-only grid of documents, where each row's link arrow opens that row's own document type. Its
' OK, right-click and menu reactions are left to derived classes. frmNuovoDocAllegato collects a
' description, an attribute code and a PDF path, validates them, and hands them to
' ArchiviazioneDM.InsertAllegato for the given document. Both forms follow the same order: create,
' freeze, wire controls and event filters, fill, unfreeze. Both filter the application-wide events
' by their own unique ID and remove their filters when the form unloads.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Common.UI
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL
Imports SAPbouiCOM


Partial Public Class frmElencoDocumenti
    ' Form standard
    Private FORM_TYPE As String = String.Format("{0}_ElencoDocumenti", "BRABENEX")


    ' Items form
    Protected Const UID_grdDoc As String = "grdDoc"

    ''' <summary>
    ''' Column UIDs of the grid's DataTable; SetData writes values by these names, so they must
    ''' match the columns defined in the ElencoDocumenti resource.
    ''' </summary>
    Private Const UID_ColDescrizione As String = "DescDoc"
    Private Const UID_ColObjType As String = "ObjType"
    Protected Const UID_ColDocEntry As String = "DocEntry"
    Private Const UID_ColDocNum As String = "DocNum"
    Private Const UID_ColDocDate As String = "DocDate"
    Private Const UID_ColCardCode As String = "CardCode"
    Private Const UID_ColCardName As String = "CardName"

    Private Const UID_cmdOK As String = "1"

    ' Controlli items form
    Protected grdDoc As SAPbouiCOM.Grid
    ''' <summary>
    ''' Kept as a field so the item event handler can switch its linked object type just before a
    ''' link is followed.
    ''' </summary>
    Private ColDocEntry As SAPbouiCOM.EditTextColumn


    ' Form
    Protected Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Copied once after creation and compared with each event's FormUID, because the handlers
    ''' receive events for every open form.
    ''' </summary>
    Private FormUniqueID As String


    ' Array per tenere traccia degli oggetti (documenti) su cui è stato fatto il clic destro sul relativo contenitore (dlg, email, ...)
    Protected _Docs As IList(Of Documento)

    ' Costruttore
    Public Sub New(ByVal titolo As String,
                   ByVal docs As IList(Of Documento))

        ' Stored before the form is built so SetData and any overriding handlers in derived
        ' classes work on the same list.
        _Docs = docs

        ' Creation errors are logged and shown rather than thrown, so the constructor can finish
        ' with Form still Nothing; Show checks for that.
        Try
            ' Creo la form
            CreateForm()

            ' Risorse grafiche
            Form.Freeze(True)

            ' Comandi standard
            FormUniqueID = Form.UniqueID
            ' Must run after FormUniqueID is set and before SetData, because SetData needs grdDoc,
            ' which SetControls assigns.
            SetForm()

            ' Titolo
            Form.Title = titolo

            ' Carico i risultati nella griglia
            SetData(_Docs)

            ' Risorse grafiche
            Form.Freeze(False)

        Catch ex As Exception
            ' The message includes the form type and the full exception text to identify which
            ' form failed to load.
            ServiziLog.LogException(ex)
            sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
        End Try
    End Sub

    ' Creo la form caricandola da risorsa
    Private Sub CreateForm()
        ' Parametri creazione form
        Dim oCreationParams As SAPbouiCOM.FormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        ' The form type groups all instances of this form, while the generated UniqueID below
        ' tells instances apart.
        oCreationParams.FormType = FORM_TYPE

        oCreationParams.XmlData = UIUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.Resources.ElencoDocumenti)
        oCreationParams.UniqueID = GenerateFormUID()

        ' Creo la form
        Form = sboApp.Forms.AddEx(oCreationParams)
    End Sub

    ' Visualizza Form
    Public Sub Show()
        ' Guards against a constructor that failed before the form was added.
        If Form IsNot Nothing Then Form.Visible = True
    End Sub

    ' Popola la form
    Private Sub SetForm()

        ' Controlli form
        SetControls()

        ' UDS e binding
        SetUDSAndBind()

        ' Event filters
        SetEventFilters()

        ' Abilito/disabilito menù
        Form.EnableMenu("1282", False) ' Nuovo
        ' Disabling these two standard menus keeps the user from switching this list form into add
        ' or find mode.
        Form.EnableMenu("1281", False) ' Ricerca

        ' Non permetto di utilizzare il Personalizza X
        Form.Settings.Enabled = False

    End Sub

    ' Riferimenti dei controlli del form
    Private Sub SetControls()
        ' Specific returns the grid's UI object behind the generic item.
        grdDoc = Form.Items.Item(UID_grdDoc).Specific

        ColDocEntry = grdDoc.Columns.Item(UID_ColDocEntry)
        ' Initial linked type only; it is overwritten from the ObjType column of the clicked row
        ' on each link press.
        ColDocEntry.LinkedObjectType = "18"
        ' The caption is blanked because the column is narrowed to about the width of the link
        ' arrow in ResizeColumns.
        ColDocEntry.TitleObject.Caption = ""
    End Sub

    ' Aggiunge UDS e binding
    Private Sub SetUDSAndBind()
    End Sub

    ' Carica i dati nella griglia
    Protected Sub SetData(ByVal docs As IList(Of Documento))
        ' Carica i risultati nella griglia
        Try
            ' The grid shows whatever is in its own DataTable, so filling the table fills the
            ' grid.
            Dim dtData As SAPbouiCOM.DataTable = grdDoc.DataTable

            dtData.Rows.Clear()
            ' Adds all rows in one call; row i then receives docs(i). For example, three documents
            ' give rows 0 to 2.
            dtData.Rows.Add(docs.Count)

            For i As Integer = 0 To docs.Count - 1
                dtData.SetValue(UID_ColObjType, i, docs(i).ObjectType)
                ' The document type description is derived from the object type, so rows with the
                ' same ObjectType show the same text.
                dtData.SetValue(UID_ColDescrizione, i, Common.Servizi.ServiziDocumento.GetDescrizioneTipoDocumento(docs(i).ObjectType))
                dtData.SetValue(UID_ColDocEntry, i, docs(i).DocEntry)
                dtData.SetValue(UID_ColDocNum, i, docs(i).DocNum)
                dtData.SetValue(UID_ColDocDate, i, docs(i).DocDate)
                dtData.SetValue(UID_ColCardCode, i, docs(i).CardCode)
                dtData.SetValue(UID_ColCardName, i, docs(i).CardName)
            Next

            ' Rilascio risorse
            dtData = Nothing

            ' Widths are recalculated after the data is in, since auto-resize sizes columns to
            ' their content.
            ResizeColumns()
        Catch ex As Exception
            ' Errors while filling, including a Nothing list, are logged and shown; the grid keeps
            ' whatever rows were already written.
            ServiziLog.LogException(ex)
            sboApp.MessageBox(ex.ToString)
        End Try
    End Sub

    ' Correzione alla visualizzazione delle colonne
    Private Sub ResizeColumns()
        grdDoc.AutoResizeColumns()
        ' Applied after AutoResizeColumns, which would otherwise widen the DocEntry column again.
        grdDoc.Columns.Item(UID_ColDocEntry).Width = 16
    End Sub

    ' Dichiarazione eventi
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)

        ' The UI API delivers item events from all forms, so anything not from this instance is
        ' ignored.
        If pVal.FormUID = FormUniqueID Then
            If pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case BoEventTypes.et_ITEM_PRESSED
                        ' Click sul bottone
                        Select Case pVal.ItemUID
                            Case UID_cmdOK
                                ' Click su Ok
                                Manage_cmdOK_Click()
                        End Select
                    Case BoEventTypes.et_MATRIX_LINK_PRESSED
                        ' Done before the action so the link opens the right kind of document.
                        ' GetDataTableRowIndex maps the visual row to the DataTable row, so the
                        ' lookup stays correct if the grid's rows do not line up one-to-one with
                        ' the DataTable.
                        ColDocEntry.LinkedObjectType = grdDoc.DataTable.GetValue(UID_ColObjType, grdDoc.GetDataTableRowIndex(pVal.Row)).ToString
                End Select
            Else
                Select Case pVal.EventType
                    Case BoEventTypes.et_FORM_UNLOAD
                        ' Done on unload after the action so this instance stops receiving events
                        ' once the form is gone.
                        RemoveFilters()

                    Case BoEventTypes.et_FORM_RESIZE
                        ResizeColumns()

                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Right-click events are passed to OnRightClick only for this form; derived classes decide
    ''' what to add or do.
    ''' </summary>
    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If eventInfo.FormUID = FormUniqueID Then
            ' Clic destro
            OnRightClick(eventInfo)
        End If
    End Sub

    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        ' Menu events carry no form UID, so the active form is used to route them to the instance
        ' the user is working in.
        If Form.Selected Then

            OnMenuClick(pVal)

        End If
    End Sub

    ' Clic destro
    Protected Overridable Sub OnRightClick(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo)

        ' devo sovrascriverla su eventuali classi derivate

    End Sub

    ' Menu
    Protected Overridable Sub OnMenuClick(ByRef pVal As SAPbouiCOM.MenuEvent)

        ' devo sovrascriverla su eventuali classi derivate

    End Sub

    ''' <summary>
    ''' Called before the OK button's own action runs; overriding code can set BubbleEvent-style
    ''' behaviour only through its own means, since the flag is not passed on here.
    ''' </summary>
    Protected Overridable Sub Manage_cmdOK_Click()

        ' devo sovrascriverla su eventuali classi derivate

    End Sub

    ' Chiude la form
    Public Sub Close()
        Form.Close()
    End Sub
End Class


Partial Public Class frmNuovoDocAllegato

    ' Form standard
    Private FORM_TYPE As String = String.Format("{0}_NuovoDocAllegato", "BRABENEX")


    ' Items form
    Private Const UID_txtDescrizione As String = "txtDescriz"
    ''' <summary>
    ''' Combo whose value is bound to UDS_3; its valid values come from the attribute table at load
    ''' time.
    ''' </summary>
    Private Const UID_cboAttributi As String = "cboAttribu"
    Private Const UID_txtFile As String = "txtFile"
    Private Const UID_cmdOK As String = "cmdOK"
    Private Const UID_cmdBrowse As String = "cmdBrowse"

    ' Controlli items form
    Private txtDescrizione As SAPbouiCOM.EditText
    Private cboAttributi As SAPbouiCOM.ComboBox
    Private txtFile As SAPbouiCOM.EditText

    ' Form
    Private Form As SAPbouiCOM.Form
    ''' <summary>
    ''' Used by SBO_Application_ItemEvent to keep only this instance's events.
    ''' </summary>
    Private FormUniqueID As String

    ' Documento
    Private _ObjectType As String
    ''' <summary>
    ''' Identify the document the new attachment belongs to; both are passed unchanged into
    ''' DocArcAllegato.
    ''' </summary>
    Private _DocEntry As Integer


    ' Costruttore
    Public Sub New(ByVal objectType As String,
                   ByVal docEntry As Integer)

        ' Saved before the form is created so they are available when OK is pressed, whatever
        ' happens during creation.
        _ObjectType = objectType
        _DocEntry = docEntry

        ' As in the list form, errors during creation are logged and shown and are not propagated
        ' to the caller.
        Try
            ' Creo la form
            CreateForm()

            ' Risorse grafiche
            Form.Freeze(True)

            ' Comandi standard
            FormUniqueID = Form.UniqueID
            ' SetForm binds the UDS before loading the combo, so the default attribute can be
            ' written through its UDS.
            SetForm()

            ' Risorse grafiche
            Form.Freeze(False)

        Catch ex As Exception
            ServiziLog.LogException(ex)
            sboApp.MessageBox(String.Format("Errore durante il caricamento della form {0}: {1}", FORM_TYPE, ex.ToString))
        End Try
    End Sub

    ' Creo la form caricandola da risorsa
    Private Sub CreateForm()
        ' Parametri creazione form
        Dim oCreationParams As SAPbouiCOM.FormCreationParams = sboApp.CreateObject(SAPbouiCOM.BoCreatableObjectType.cot_FormCreationParams)
        oCreationParams.FormType = FORM_TYPE
        oCreationParams.XmlData = UIUtils.EnableAdaptFontSizeInFormXmlData(My.Resources.Resources.NuovoDocAllegato)
        oCreationParams.UniqueID = GenerateFormUID()

        ' Creo la form
        Form = sboApp.Forms.AddEx(oCreationParams)
    End Sub

    ' Visualizza Form
    Public Sub Show()
        If Form IsNot Nothing Then Form.Visible = True
    End Sub

    ' Popola la form
    Private Sub SetForm()

        ' Controlli form
        SetControls()

        ' UDS e binding
        SetUDSAndBind()

        ' Event filters
        SetEventFilters()

        ' Combo con gli attributi
        LoadComboAttributi()

        ' Abilito/disabilito menù
        Form.EnableMenu("1282", False) ' Nuovo
        ' Disabling the standard add and find menus keeps the form as a plain input dialog.
        Form.EnableMenu("1281", False) ' Ricerca

        ' Focus starts on the description, the first field ControllaDati checks.
        txtDescrizione.Active = True

    End Sub

    ' Combo con gli attributi
    Private Sub LoadComboAttributi()

        ' Attributi
        Dim attributi As IList(Of BO.AttributoAllegato) = DAL.AttributoAllegatoDM.GetAll()

        ' Each attribute becomes a combo entry with its code as value and its description as text;
        ' duplicate codes would make Add fail.
        For Each attributo In attributi
            ' Inserisco l'attributo in combo
            cboAttributi.ValidValues.Add(attributo.Codice, attributo.Descrizione)
        Next


        ' imposto di default
        AddOn.SetUdsValue(Form, UID_cboAttributi, RingParams.Archiviazione.CodiceAttributoDefault)

    End Sub


    ' Riferimenti dei controlli del form
    Private Sub SetControls()
        ' All three controls must exist in the NuovoDocAllegato resource, or Specific on a missing
        ' item throws and creation stops.
        txtDescrizione = Form.Items.Item(UID_txtDescrizione).Specific
        cboAttributi = Form.Items.Item(UID_cboAttributi).Specific
        txtFile = Form.Items.Item(UID_txtFile).Specific
    End Sub

    ' Aggiunge UDS e binding
    Private Sub SetUDSAndBind()
        ' Sizes cap input: 100 characters of description, 8 for the attribute code, 254 for the
        ' file path.
        AddUDSAndBind(Form, UID_txtDescrizione, "UDS_1", BoDataType.dt_SHORT_TEXT, 100)
        AddUDSAndBind(Form, UID_cboAttributi, "UDS_3", BoDataType.dt_SHORT_TEXT, 8)
        AddUDSAndBind(Form, UID_txtFile, "UDS_6", BoDataType.dt_SHORT_TEXT, 254)
    End Sub

    ''' <summary>
    ''' Only after-action events are handled, so OK and Browse run after the standard button press
    ''' completes.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        If pVal.FormUID = FormUniqueID Then
            If Not pVal.BeforeAction Then
                Select Case pVal.EventType
                    Case BoEventTypes.et_ITEM_PRESSED
                        ' Click sul bottone
                        Select Case pVal.ItemUID
                            Case UID_cmdOK
                                ' Click su Ok
                                Manage_OK_Click()
                            Case UID_cmdBrowse
                                ' Click su Browse
                                Browse()
                        End Select

                    Case BoEventTypes.et_FORM_UNLOAD
                        RemoveFilters()

                End Select
            End If
        End If
    End Sub

    ' Gestione click su OK
    Private Sub Manage_OK_Click()

        ' Messaggio
        AddOn.StatusBarMsg("Operazione in corso...", BoMessageTime.bmt_Long, BoStatusBarMessageType.smt_Warning)

        ' Controllo i dati
        If ControllaDati() Then
            ' Exceptions from the insert are caught here, so the form stays open with its data for
            ' a retry.
            Try
                ' Inserisce il nuovo allegato
                If NuovoAllegato() Then
                    ' Messaggio
                    AddOn.StatusBarMsg("Operazione terminata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Success)

                    ' Esco
                    Close()
                Else
                    AddOn.StatusBarMsg("Operazione annullata.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Warning)
                End If

            Catch ex As Exception
                ' Messaggio
                AddOn.StatusBarMsg("Errore durante l'operazione.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
                ' The full exception is both logged and shown in a message box, after the status
                ' bar error.
                ServiziLog.LogException(ex)
                sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which shows a status bar error and, for
    ''' input fields, moves focus there.
    ''' </summary>
    Private Function ControllaDati() As Boolean

        ' Trim makes a description of only spaces count as empty.
        If txtDescrizione.Value.Trim = "" Then
            AddOn.StatusBarMsg("Inserire la descrizione dell'allegato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            txtDescrizione.Active = True
            Return False

        ElseIf String.IsNullOrWhiteSpace(txtFile.Value) OrElse Not IO.File.Exists(txtFile.Value) Then
            AddOn.StatusBarMsg("File di origine mancante o non trovato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            txtFile.Active = True
            Return False

        ElseIf Not IO.Path.GetExtension(txtFile.Value).ToUpper.Contains("PDF") Then
            AddOn.StatusBarMsg("File di origine deve essere un pdf.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            txtFile.Active = True
            Return False

        ElseIf cboAttributi.Selected Is Nothing OrElse cboAttributi.Selected.Value.Trim = "" Then
            AddOn.StatusBarMsg("Selezionare l'attributo dell'allegato.", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            cboAttributi.Active = True
            Return False

        ElseIf RingParams.Archiviazione.CartellaArchiviazioneDocumenti = "" OrElse
               Not IO.Directory.Exists(RingParams.Archiviazione.CartellaArchiviazioneDocumenti) Then
            AddOn.StatusBarMsg("Cartella per l'archiviazione documenti non definita o invalida.(" & RingParams.Archiviazione.CartellaArchiviazioneDocumenti & ")", BoMessageTime.bmt_Short, BoStatusBarMessageType.smt_Error)
            Return False

        Else
            Return True
        End If

    End Function


    ' Inserisce il nuovo allegato
    Private Function NuovoAllegato() As Boolean

        ' The path is taken as entered, without trimming, and passed as the source file to
        ' InsertAllegato.
        Dim file As String = txtFile.Value

        ' The attribute code is read from the UDS bound to the combo; description is trimmed as in
        ' ControllaDati.
        Dim allegato As New DocArcAllegato() With {.ObjectType = _ObjectType,
                                                   .DocEntry = _DocEntry,
                                                   .Descrizione = txtDescrizione.Value.Trim,
                                                   .CodiceAttributo = AddOn.GetUdsValue(Form, UID_cboAttributi)}
        ' The folder is passed explicitly; ControllaDati has already checked that it exists.
        DAL.ArchiviazioneDM.InsertAllegato(allegato,
                                           file,
                                           RingParams.Archiviazione.CartellaArchiviazioneDocumenti)

        ' Failures surface as exceptions handled by the caller's Catch rather than as a False
        ' result.
        Return True
    End Function

    ' Chiude la form
    Public Sub Close()
        ' Closing unloads the form, which triggers the FORM_UNLOAD handling that removes the event
        ' filters.
        Form.Close()
    End Sub


    ''' <summary>
    ''' Opens a file dialog filtered to PDF files and copies the chosen path into txtFile, and so
    ''' into UDS_6.
    ''' </summary>
    Private Sub Browse()

        Dim file As String = ""

        Using browser As New Common.GetFileName(Common.SBOPlugins.Enumerations.eFileDialog.fdOpen)
            browser.DefaultExt = "pdf"
            browser.Filter = "pdf file (*.pdf)|*.pdf"
            browser.Title = "Indicare percorso e nome del file da allegare"
            browser.ShowDialog()

            ' Read inside the Using block because the dialog object is disposed when it ends.
            file = browser.FileName
        End Using

        ' An empty result leaves any previously entered path as it was.
        If file <> "" Then
            txtFile.Value = file
        End If

    End Sub

End Class
