' Adds an "Archiviazione" context menu to a report form whose matrix lists documents, and runs two
' archive tasks on those documents. The base class binds to an existing form through its UID and
' works out which matrix and columns to read from three abstract IDs. A right-click creates the
' popup before the menu opens and removes it afterward. Choosing an entry opens a
' frmSceltaAttributi dialog, whose AttributiScelti event starts the task. Each task calls
' EsplodiRighe, then GetDocs, then ServiziArchiviazione. frmReportFiscaleDichiarazione supplies
' the IDs and expands rows by clicking a button.
Imports VELLANIA.Common
Imports VELLANIA.Common.Servizi
Imports VELLANIA.Ring.BO
Imports VELLANIA.Ring.DAL

Partial Friend MustInherit Class frmReportArchiviazioneBase

#Region "Variabili form"

    ''' <summary>
    ''' Matrix named by UID_Matrix, taken in SetControls; GetDocs reads its rows and the right-click
    ''' handler checks its RowCount.
    ''' </summary>
    Protected Mtx As SAPbouiCOM.Matrix

#Region "Oggetti base della form"

    Protected Form As SAPbouiCOM.Form
    Protected FormUniqueID As String

#Region "Filtri eventi form"

    ''' <summary>
    ''' Set once in SetForm from the matrix item's visibility; when False, right-click and menu
    ''' events are ignored.
    ''' </summary>
    Private _ListenEvents As Boolean

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Item UIDs that each subclass supplies; the constructor calls SetForm, which reads
    ''' UID_Matrix, so the override must not depend on subclass fields set in its own constructor.
    ''' </summary>
    Protected MustOverride ReadOnly Property UID_Matrix As String
    Protected MustOverride ReadOnly Property UID_ColObjType As String
    Protected MustOverride ReadOnly Property UID_ColDocEntry As String

    ''' <summary>
    ''' Builds the menu only when the click reports no item UID, so right-clicks on a control add
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub OnCreateContextMenu(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo)
        If eventInfo.ItemUID = "" Then
            CreaMenuArchiviazione()
        End If
    End Sub

    Protected Overridable Sub OnRemoveContextMenu()
        RimuoviMenuArchiviazione()
    End Sub

#Region "Inizializzazione"

    ''' <summary>
    ''' Looks up the already open form by UID. Any failure, including an unknown UID, is logged and
    ''' shown in a message box instead of being thrown, which can leave Form or Mtx unset.
    ''' </summary>
    Protected Sub New(ByVal formUID As String)
        Try
            FormUniqueID = formUID
            Form = AddOn.sboApp.Forms.Item(FormUniqueID)

#Region "Inizializzazione controlli ed eventi"

            ' Freezing stops redraws during setup; the Finally unfreezes the form even if SetForm
            ' throws, and the outer Catch then reports the error.
            Form.Freeze(True)
            Try
                SetForm()
            Finally
                Form.Freeze(False)
            End Try

#End Region

        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox("Errore durante il caricamento." & ex.ToString)
        End Try
    End Sub

#Region "Inizializzazione form"

    Private Sub SetForm()
        SetControls()
        SetUDSAndBind()
        SetEventFilters()

        ' Evaluated after the controls are set; if the matrix is hidden, this instance never
        ' reacts to clicks or menus.
        _ListenEvents = Form.Items.Item(UID_Matrix).Visible
    End Sub

    Private Sub SetControls()
        Mtx = Form.Items.Item(UID_Matrix).Specific
    End Sub

#Region "Inizializzazione dati"

    Private Sub SetUDSAndBind()
    End Sub

#End Region

#End Region

#End Region

#Region "Gestione eventi form"

    ''' <summary>
    ''' Acts only after the event on this instance's form; an unload of the form removes its event
    ''' filters.
    ''' </summary>
    Private Sub SBO_Application_ItemEvent(ByVal FormUID As String, ByRef pVal As SAPbouiCOM.ItemEvent, ByRef BubbleEvent As Boolean)
        'Se l'oggetto attuale non è la form riferita all'oggetto della classe allora non catturo gli eventi della form attuale
        If pVal.FormUID = FormUniqueID _
            AndAlso pVal.BeforeAction = False Then
            Select Case pVal.EventType
                Case SAPbouiCOM.BoEventTypes.et_FORM_UNLOAD
                    RemoveFilters()
            End Select
        End If
    End Sub

    Private Sub SBO_Application_RightClickEvent(ByRef eventInfo As SAPbouiCOM.ContextMenuInfo, ByRef BubbleEvent As Boolean)
        If _ListenEvents _
            AndAlso eventInfo.FormUID = FormUniqueID _
            Then
            Try
                ' The same right-click arrives twice. Before the menu opens the popup is built,
                ' but only if the matrix has rows. After the menu closes the popup is removed.
                If eventInfo.BeforeAction Then
                    '/*** Prima dell'apertura del menu ***/
                    If Mtx.RowCount > 0 Then
                        OnCreateContextMenu(eventInfo)
                    End If
                Else
                    '/*** Dopo l'apertura del menu ***/
                    OnRemoveContextMenu()
                End If
            Catch ex As Exception
                ServiziLog.LogException(ex)
                AddOn.sboApp.MessageBox(ex.ToString)
            End Try
        End If
    End Sub

    Protected Sub CreaMenuArchiviazione()
        ' Inserts the popup at position 1 under menu "1280", then adds two entries under it at
        ' positions 1 and 2. Adding it again while it still exists would fail, so it relies on the
        ' removal that runs after each click.
        AddOn.sboApp.Menus.Item("1280").SubMenus.Add(UID_MY_MENU_ARCHMAIN,
            "Archiviazione",
            SAPbouiCOM.BoMenuType.mt_POPUP,
            1)
        Dim menus As SAPbouiCOM.Menus = AddOn.sboApp.Menus.Item(UID_MY_MENU_ARCHMAIN).SubMenus

        menus.Add(UID_MY_MENU_ARCHSALVAALL, "Salva allegati con nome", SAPbouiCOM.BoMenuType.mt_STRING, 1)
        menus.Add(UID_MY_MENU_ARCHDOCNOALL, "Documenti senza allegato", SAPbouiCOM.BoMenuType.mt_STRING, 2)
    End Sub

    Private Sub RimuoviMenuArchiviazione()
        ' The Exists check covers clicks where nothing was created, for example an empty matrix.
        If AddOn.sboApp.Menus.Exists(UID_MY_MENU_ARCHMAIN) Then
            AddOn.sboApp.Menus.RemoveEx(UID_MY_MENU_ARCHMAIN)
        End If
    End Sub

    ''' <summary>
    ''' Menu events are application-wide, so Form.Selected limits handling to this form when it is
    ''' the active window.
    ''' </summary>
    Private Sub SBO_Application_MenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent, ByRef BubbleEvent As Boolean)
        'Se l'oggetto attuale non è la form riferita all'oggetto della classe allora non catturo gli eventi della form attuale
        If _ListenEvents _
            AndAlso Form.Selected _
            AndAlso pVal.BeforeAction = False Then
            Select Case pVal.MenuUID
                Case UID_MY_MENU_ARCHSALVAALL
                    ShowScegliAttributiSalvaAllegati()
                Case UID_MY_MENU_ARCHDOCNOALL
                    ShowScegliAttributiDocumentiSenzaAllegato()
            End Select

            ' Runs for every menu event that passes the filter, not only the two archive entries.
            OnAfterMenuEvent(pVal)
        End If
    End Sub

    Protected Overridable Sub OnAfterMenuEvent(ByRef pVal As SAPbouiCOM.MenuEvent)

    End Sub
#End Region

#Region "Gestione funzioni"
    ''' <summary>
    ''' Rows are 1-based. With False every row is read. With True only the first selected row is
    ''' read and the loop then stops; if that row's DocEntry is empty, the result is an empty list.
    ''' Example: rows 1..3 with row 2 selected and True returns only row 2. DocEntry text must
    ''' convert with CInt.
    ''' </summary>
    Protected Function GetDocs(ByVal soloPrimoSelezionato As Boolean) As List(Of Documento)
        Dim listaDoc As New List(Of Documento)
        With Mtx
            Dim ObjType As String
            Dim DocEntry As String
            ' Recupero tutti gli oggetti dalla matrice
            Dim righe As Integer = .RowCount
            For index As Integer = 1 To righe
                'Se chiesto solo il primo e la riga non è selezionata passo alla successiva
                If soloPrimoSelezionato = True And .IsRowSelected(index) = False Then Continue For
                DocEntry = CType(.Columns.Item(UID_ColDocEntry).Cells.Item(index).Specific, SAPbouiCOM.EditText).Value
                ' Rows with an empty DocEntry are skipped, so the list can be shorter than
                ' RowCount.
                If DocEntry.Length > 0 Then
                    ObjType = CType(.Columns.Item(UID_ColObjType).Cells.Item(index).Specific, SAPbouiCOM.EditText).Value
                    listaDoc.Add(New Documento(ObjType, CInt(DocEntry)))
                End If
                'Se chiesto solo il primo esco 
                If soloPrimoSelezionato = True Then Exit For
            Next
        End With
        Return listaDoc
    End Function

    ''' <summary>
    ''' Called before GetDocs so that subclasses can add hidden rows to the matrix first; the base
    ''' version does nothing.
    ''' </summary>
    Protected Overridable Sub EsplodiRighe()

    End Sub
#Region "Gestione Archiviazione"

#Region "Allegati con nome"
    Private Sub ShowScegliAttributiSalvaAllegati()
        ' The dialog is tied to this form's UID, and the task starts only when the dialog raises
        ' AttributiScelti.
        Dim f As New frmSceltaAttributi
        f.SetOwner(FormUniqueID)
        AddHandler f.AttributiScelti, AddressOf SalvaAllegati_AttributiScelti
        f.Show()
    End Sub
    Private Sub SalvaAllegati(ByVal attributiscelti() As String)
        Dim PercorsoFileFinale As String = ""
        Try
            AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)

            'Giro i documenti e allungo le righe se ci sono delle esplosioni
            EsplodiRighe()
            'Elaboro l'array
            PercorsoFileFinale = ServiziArchiviazione.SalvaAllegatiConNome(GetDocs(False), True, attributiscelti)
            ' An empty path means the service stopped early. A path to an existing file is opened
            ' with the default program. A path with no file means no attachment was found.
            If PercorsoFileFinale.Length = 0 Then
                AddOn.StatusBarMsg("Operazione interrotta.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            ElseIf IO.File.Exists(PercorsoFileFinale) Then
                AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
                Process.Start(PercorsoFileFinale)
            Else
                AddOn.StatusBarMsg("Non è stato trovato nessun allegato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            End If
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub
    Private Sub SalvaAllegati_AttributiScelti(ByVal attributiScelti() As String, ByVal istance As frmSceltaAttributi)
        ' Detaches first, so each dialog starts at most one save through this handler.
        RemoveHandler istance.AttributiScelti, AddressOf SalvaAllegati_AttributiScelti
        SalvaAllegati(attributiScelti)
    End Sub
#End Region
#Region "Documenti senza allegato"
    Private Sub ShowScegliAttributiDocumentiSenzaAllegato()
        Dim f As New frmSceltaAttributi
        f.SetOwner(FormUniqueID)
        AddHandler f.AttributiScelti, AddressOf DocumentiSenzaAllegato_AttributiScelti
        f.Show()
    End Sub
    Private Sub DocumentiSenzaAllegato_AttributiScelti(ByVal attributiScelti() As String, ByVal istance As frmSceltaAttributi)
        RemoveHandler istance.AttributiScelti, AddressOf DocumentiSenzaAllegato_AttributiScelti
        Dim prose As String = ""
        ' Keeps only attributes whose Codice was chosen, so unknown codes are dropped. Their
        ' descriptions are listed in the confirmation text.
        Dim varAttributi = From Attributo As AttributoAllegato In AttributoAllegatoDM.GetAll
                           Where attributiScelti.Contains(Attributo.Codice)
        For Each attr In varAttributi
            prose &= " , " & attr.Descrizione
        Next

        ' Substring(3) drops the leading " , " separator. Example: descriptions A and B build " ,
        ' A , B", which becomes "A , B".
        prose = "Nell'elenco di documenti che verrà visualizzato, ogni documento sarà privo di ognuno dei seguenti allegati:" & vbNewLine & _
        prose.Substring(3) & "." & vbNewLine & _
        "Continuare?"

        'Finestra di message box 
        If AddOn.sboApp.MessageBox(prose, 1, "Si", "No") = 1 Then
            ShowDocumentiSenzaAllegato(attributiScelti)
        Else
            AddOn.StatusBarMsg("Operazione interrotta.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
        End If

    End Sub

    Private Sub ShowDocumentiSenzaAllegato(ByVal attributiscelti() As String)
        Try
            AddOn.StatusBarMsg("Operazione in corso...", SAPbouiCOM.BoMessageTime.bmt_Long, SAPbouiCOM.BoStatusBarMessageType.smt_Warning)
            EsplodiRighe()
            ' Only a non-empty result opens frmElencoDocumenti; an empty result just reports that
            ' nothing was found.
            Dim listadoc As List(Of Documento) = ServiziArchiviazione.DocumentiSenzaAllegato(GetDocs(False), attributiscelti)
            If listadoc.Count = 0 Then
                AddOn.StatusBarMsg("Nessun documento trovato.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            Else
                Dim frmElenco As New frmElencoDocumenti("Elenco documenti senza allegati", listadoc)
                frmElenco.Show()
                AddOn.StatusBarMsg("Operazione completata.", SAPbouiCOM.BoMessageTime.bmt_Short, SAPbouiCOM.BoStatusBarMessageType.smt_Success)
            End If
        Catch ex As Exception
            ServiziLog.LogException(ex)
            AddOn.sboApp.MessageBox(ex.ToString)
        End Try
    End Sub
#End Region

#End Region

#End Region
End Class

''' <summary>
''' Supplies matrix "5", ObjType column "28" and DocEntry column "29" to the base class.
''' </summary>
Friend NotInheritable Class frmReportFiscaleDichiarazione
    Inherits frmReportArchiviazioneBase

    Const UID_cmdEsplodere As String = "3"

#Region "Oggetti base della form"

    Protected Overrides ReadOnly Property UID_ColDocEntry As String
        Get
            Return "29"
        End Get
    End Property

    Protected Overrides ReadOnly Property UID_ColObjType As String
        Get
            Return "28"
        End Get
    End Property
    Protected Overrides ReadOnly Property UID_Matrix As String
        Get
            Return "5"
        End Get
    End Property

#End Region

    Public Sub New(ByVal formUID As String)
        MyBase.New(formUID)
    End Sub

    ''' <summary>
    ''' Clicks button "3" so the matrix is expanded before GetDocs reads it.
    ''' </summary>
    Protected Overrides Sub EsplodiRighe()
        Form.Items.Item(UID_cmdEsplodere).Click(SAPbouiCOM.BoCellClickType.ct_Regular)
    End Sub

End Class
