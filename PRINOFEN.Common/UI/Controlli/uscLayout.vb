' Lets the user pick, save, rename, delete, share, export, import and reset named layouts for a
' single DevExpress control on a form: a grid, a pivot grid optionally paired with a chart, or a
' tree list. Every Initialize overload funnels into Inizializza, which stores the form, the
' controls, the IServiziLayout service and the user code, then loads the layouts into bdsLayout,
' which feeds the lookup editor Lke. Stored layouts are read and written through the service,
' while DXLayoutHelperDB turns controls into byte streams and back. Choosing an entry in Lke fires
' EditValueChanged, which applies the layout and raises LayoutCaricato. Initialize must run before
' any button or key action, since every path reads the fields it sets.
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.Utils.Filtering
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraPivotGrid
Imports PRINOFEN.Common.AppFX.Utils
Imports PRINOFEN.Common.Core
Imports PRINOFEN.Common.Servizi
Imports PRINOFEN.Common.UI.Utils
Imports Newtonsoft.Json

Namespace UI.Controlli
Public Class uscLayout
    ''' <summary>
    ''' Taken from the form's Tag. It is the key passed to GetByFormID and stamped on every layout
    ''' built here.
    ''' </summary>
    Dim IdForm As String = String.Empty
    Dim Form As Form
    ''' <summary>
    ''' Controllo1 is the grid, pivot or tree list whose layout is managed. Every method branches on
    ''' its runtime type, so any other type falls through all the branches and nothing happens.
    ''' </summary>
    Dim Controllo1 As Object
    ''' <summary>
    ''' Set only when a chart is paired with a pivot grid, otherwise Nothing. Its layout travels in
    ''' Layout2 and IDControllo2.
    ''' </summary>
    Dim Controllo2 As Object
    Dim ServiziLayout As IServiziLayout
    Dim CodiceUtente As String = String.Empty
    Dim LayoutHelper As DXLayoutHelperDB
    ''' <summary>
    ''' The full list fetched for the control, including other users' private layouts. bdsLayout may
    ''' be bound to a filtered copy of it instead.
    ''' </summary>
    Dim Layouts As IList(Of Core.Layout) = New List(Of Core.Layout)
    ''' <summary>
    ''' Records whether bdsLayout currently shows the unfiltered list. PopolaLayout reads it so that
    ''' a refresh keeps the user's choice.
    ''' </summary>
    Dim MostraLayoutAltriUtenti As Boolean = False

    ''' <summary>
    ''' frm.Tag must not be Nothing, or ToString throws. PopolaLayout has to run before the
    ''' visibility check, because that check scans Layouts. The final NascondiLayoutAltriUtenti
    ''' forces the filtered view, so other users' private layouts start hidden even when the toggle
    ''' button is shown.
    ''' </summary>
    Private Sub Inizializza(ByVal frm As Form, ctrl1 As Object, ctrl2 As Object, ByVal serv As IServiziLayout, ByVal codUte As String, perGriglieUsaSerializzatorePersonalizzato As Boolean)
        IdForm = frm.Tag.ToString()
        Form = frm
        Controllo1 = ctrl1
        Controllo2 = ctrl2
        ServiziLayout = serv
        CodiceUtente = codUte
        LayoutHelper = New DXLayoutHelperDB(ServiziLayout, CodiceUtente, perGriglieUsaSerializzatorePersonalizzato)
        PopolaLayout()
        AbilitaVisualizzazioneLayoutPrivatiUtenti()
        NascondiLayoutAltriUtenti()
    End Sub

    '''' <summary>
    '''' Verifica se ci sono layout appartenenti ad altri utenti e se i medesimi sono privati. In tal caso abilita la visualizzazione
    '''' dei medesimi.
    '''' </summary>
    Private Sub AbilitaVisualizzazioneLayoutPrivatiUtenti()
        ' The editor's button at index 7 is shown only when the filtered view actually hides
        ' something. When it is hidden, the creator column is hidden too.
        MostraLayoutAltriUtenti = PuoVisualizzareLayoutAltriUtenti()
        If MostraLayoutAltriUtenti Then
            Lke.Properties.Buttons(7).Visible = True
        Else
            Lke.Properties.Buttons(7).Visible = False
            colCodiceUtenteCreazione.Visible = False
        End If
    End Sub

    Private Function PuoVisualizzareLayoutAltriUtenti() As Boolean
        ' Matches a layout that is not public and was created by someone else. Public layouts and
        ' the user's own private ones already appear in the filtered view, so only a match like
        ' this makes the toggle meaningful.
        Dim layoutTrovato As Core.Layout = Layouts.Where(Function(L) L.Visibilita <> Core.Layout.enVisibilita.Pubblica AndAlso L.CodiceUtenteCreazione <> CodiceUtente).FirstOrDefault()

        If layoutTrovato IsNot Nothing Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Grid overload that uses the default grid serializer.
    ''' </summary>
    Public Sub Initialize(ByVal frm As Form, ctrl1 As GridControl, ByVal serv As IServiziLayout, ByVal codUte As String)
        Inizializza(frm, ctrl1, Nothing, serv, codUte, False)
    End Sub

    ''' <summary>
    ''' Grid overload that lets the caller choose the custom serializer, which is handed on to
    ''' DXLayoutHelperDB.
    ''' </summary>
    Public Sub Initialize(ByVal frm As Form, ctrl1 As GridControl, ByVal serv As IServiziLayout, ByVal codUte As String, ByVal usaSerializzatorePersonalizzato As Boolean)
        Inizializza(frm, ctrl1, Nothing, serv, codUte, usaSerializzatorePersonalizzato)
    End Sub

    ''' <summary>
    ''' Il metodo serve per inizializzare prioritariamente la griglia, ma in basso c'è il parametro 'doApplicaLayoutPredefinito' per applicare il layout predefinito.
    ''' </summary>
    Public Sub Initialize(ByVal frm As Form, ctrl1 As GridControl, ByVal serv As IServiziLayout, ByVal codUte As String,
                          ByVal salvaLayoutOriginaleDelleGriglie As Boolean, ByVal doApplicaLayoutPredefinito As Boolean)
        ' The optional snapshot of the grid layouts is taken after the basic setup but before the
        ' default layout is applied, so it captures the form's own layout rather than a stored
        ' one.
        Me.Inizializza(frm, ctrl1, Nothing, serv, codUte, False)
        If salvaLayoutOriginaleDelleGriglie Then
            DXLayoutHelperFS.SalvaLayoutGriglie(frm, True)
        End If
        If doApplicaLayoutPredefinito Then
            Me.ApplicaLayoutPredefinito()
        End If
    End Sub

    ''' <summary>
    ''' Pivot overload with an attached chart, which is kept as Controllo2.
    ''' </summary>
    Public Sub Initialize(ByVal frm As Form, ctrl1 As PivotGridControl, ctrl2 As ChartControl, ByVal serv As IServiziLayout, ByVal codUte As String)
        Inizializza(frm, ctrl1, ctrl2, serv, codUte, False)
    End Sub
    Public Sub Initialize(ByVal frm As Form, ctrl1 As PivotGridControl, ByVal serv As IServiziLayout, ByVal codUte As String)
        Inizializza(frm, ctrl1, Nothing, serv, codUte, False)
    End Sub

    Public Sub Initialize(ByVal frm As Form, ctrl1 As DevExpress.XtraTreeList.TreeList, ByVal serv As IServiziLayout, ByVal codUte As String)
        Inizializza(frm, ctrl1, Nothing, serv, codUte, False)
    End Sub

    ''' <summary>
    ''' Applica il layout predefinito all'utente corrente.
    ''' </summary>
    ''' <remarks>La logica voleva scegliere prima quello di ultima modifica (postergando quello modificato per ultimo...), ma non è possibile
    ''' tenere traccia dell'utilizzo del singolo layout senza complicare notevolmente e concettualmente il tutto. E' anche così garantita
    ''' una migliore stabilità usando l'ouput del metodo 'GeDeafult', del servizio, invece di distinti algoritmi con appeso quelli che calcolano
    ''' l'ultimo modificato... Essendo quello predefinito l'originale si presuppone 'funzioni' e stop.
    ''' Ho provato a pensare anche come 'aggirare' quella logica della sotto-chiave, poi mi sono arreso e il modello e i servizi hanno
    ''' la versione non idonea alla distinzione del single user... :-| 
    ''' </remarks>
    Public Sub ApplicaLayoutPredefinito()
        ' l starts as a LayoutSconosciuto, so an unsupported control type reaches the final check
        ' unchanged and nothing is selected. The control's Tag must not be Nothing.
        Dim l As Core.Layout
        If Not Me.Form Is Nothing AndAlso Not Me.Form.Tag Is Nothing Then
            l = New LayoutSconosciuto
            If TypeOf Controllo1 Is GridControl Then
                Dim grid As GridControl = Controllo1
                l = ServiziLayout.GetDefault(CodiceUtente, Me.Form.Tag.ToString, grid.Tag.ToString)
            ElseIf TypeOf Controllo1 Is PivotGridControl Then
                Dim pivot As PivotGridControl = Controllo1
                l = ServiziLayout.GetDefault(CodiceUtente, Me.Form.Tag.ToString, pivot.Tag.ToString)
            ElseIf TypeOf Controllo1 Is DevExpress.XtraTreeList.TreeList Then
                Dim treeList As DevExpress.XtraTreeList.TreeList = Controllo1
                l = ServiziLayout.GetDefault(CodiceUtente, Me.Form.Tag.ToString, treeList.Tag.ToString)
            End If
            ' The default is selected only if it is in the bound list, which may be filtered. A
            ' default that is another user's hidden private layout is therefore ignored. Setting
            ' EditValue fires Lke_EditValueChanged, and that handler applies the layout.
            If Not l Is Nothing AndAlso Not TypeOf l Is LayoutSconosciuto AndAlso Me.bdsLayout.List.Cast(Of Layout).Where(Function(l1) l1.Id = l.Id).Any() Then
                Lke.EditValue = l.Id
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fetches every layout for the form and the user, then keeps those whose IDControllo1 equals
    ''' the control's Tag. For a pivot, the chart id is not part of the match.
    ''' </summary>
    Private Sub PopolaLayout()
        If TypeOf Controllo1 Is GridControl Then
            Dim grid As GridControl = Me.Controllo1
            Me.Layouts = ServiziLayout.GetByFormID(Me.IdForm, Me.CodiceUtente).Where(Function(l) l.IDControllo1 = grid.Tag.ToString).ToList
            Me.bdsLayout.DataSource = Me.Layouts
        ElseIf TypeOf Controllo1 Is PivotGridControl Then
            Dim pivot As PivotGridControl = Me.Controllo1
            Me.Layouts = ServiziLayout.GetByFormID(Me.IdForm, Me.CodiceUtente).Where(Function(l) l.IDControllo1 = pivot.Tag.ToString).ToList
            Me.bdsLayout.DataSource = Me.Layouts
        ElseIf TypeOf Controllo1 Is DevExpress.XtraTreeList.TreeList Then
            Dim treeList As DevExpress.XtraTreeList.TreeList = Me.Controllo1
            Me.Layouts = ServiziLayout.GetByFormID(Me.IdForm, Me.CodiceUtente).Where(Function(l) l.IDControllo1 = treeList.Tag.ToString).ToList
            Me.bdsLayout.DataSource = Me.Layouts
        End If

        ' Re-binds the list to the current filter state, so a refresh after save, update, delete
        ' or import keeps the toggle as it was.
        If Me.MostraLayoutAltriUtenti Then
            VisualizzaLayoutAltriUtenti()
        Else
            NascondiLayoutAltriUtenti()
        End If
    End Sub

    Private Sub VisualizzaLayoutAltriUtenti()
        Me.bdsLayout.DataSource = Layouts
        Me.MostraLayoutAltriUtenti = True
        colCodiceUtenteCreazione.Visible = True
    End Sub

    Private Sub NascondiLayoutAltriUtenti()
        ' Keeps public layouts plus the non-public ones created by the current user. Example: user
        ' A sees public P and A's own private X, but not B's private Y.
        Me.bdsLayout.DataSource = Layouts.Where(Function(L) L.Visibilita = Core.Layout.enVisibilita.Pubblica OrElse (L.Visibilita <> Core.Layout.enVisibilita.Pubblica AndAlso L.CodiceUtenteCreazione = CodiceUtente)).ToList()
        Me.MostraLayoutAltriUtenti = False
        colCodiceUtenteCreazione.Visible = False
    End Sub

    Private Sub lke_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles Lke.ButtonClick
        Dim EXP As String
        ' Buttons without a Tag are ignored. The Tag is upper-cased, so matching is
        ' case-insensitive. Any exception from an action ends up in the warning box below.
        If Not e.Button.Tag Is Nothing Then
            Try
                EXP = e.Button.Tag.ToString.ToUpper
                Select Case EXP
                    Case "SALVACONNOME"
                        Dim NomeLayout As String = Me.GetNomeLayout("Nome layout", "Inserire il nome del layout", "")
                        If Not String.IsNullOrWhiteSpace(NomeLayout) Then
                            Me.SalvaConNome(NomeLayout)
                        Else
                            XtraMessageBox.Show("Nome inserito non valido", "Nome non valido", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Case "SALVA"
                        ' CInt of Nothing is 0, and ResetLayout sets -1. So a positive value means
                        ' an existing stored layout is updated in place, and anything else asks
                        ' for a name and creates a new one.
                        If CInt(Lke.EditValue) > 0 Then
                            Me.Aggiorna()
                        Else
                            Dim NomeLayout As String = Me.GetNomeLayout("Nome layout", "Inserire il nome del layout", "")
                            If Not String.IsNullOrWhiteSpace(NomeLayout) Then
                                Me.SalvaConNome(NomeLayout)
                            Else
                                XtraMessageBox.Show("Nome inserito non valido", "Nome non valido", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    Case "ELIMINA"
                        Me.Elimina()
                    Case "RIPRISTINA"
                        Me.ResetLayout()
                    Case "DEFAULT"
                        Me.ImpostaComeDefault()
                    Case "VISIBILITA"
                        Me.InvertiVisibilita()
                    Case "MOSTRATUTTO"
                        ' Switches between the full list and the filtered list.
                        If Me.MostraLayoutAltriUtenti Then
                            NascondiLayoutAltriUtenti()
                        Else
                            VisualizzaLayoutAltriUtenti()
                        End If
                End Select
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
    End Sub

    Private Function ValidaNomeLayout(nome As String) As Boolean
        ' The comparison uses the trimmed, upper-cased name, so " ultimo " becomes "ULTIMO" and is
        ' rejected. "ORIGINALE" is reserved because ResetLayout reports the original layout by
        ' that name.
        Dim n As String = nome.Trim().ToUpper()
        If n = String.Empty OrElse n = "ULTIMO" OrElse n = "ORIGINALE" Then
            Return False
        End If
        Return True
    End Function

    Private Sub Aggiorna()
        ' The grid branch builds a brand-new instance from the grid, then copies back the Id and
        ' visibility it would otherwise lose. The pivot and tree-list branches overwrite the
        ' streams on the existing instance instead.
        Dim L As Core.Layout = GetCurrentLayout()
        Dim iID As Integer = L.Id
        Dim Vis As Core.Layout.enVisibilita = L.Visibilita
        If TypeOf Controllo1 Is GridControl Then
            Dim c As GridControl = Controllo1
            L = LayoutHelper.GetLayout(DXLayoutHelperDB.enTipoLayout.ConNome, L.IDForm, c, L.CodiceUtenteCreazione, L.Descrizione)
            L.Id = iID
            L.Visibilita = Vis
        ElseIf TypeOf Controllo1 Is PivotGridControl Then
            Dim c As PivotGridControl = Controllo1
            Dim ch As ChartControl = Nothing
            If Not Controllo2 Is Nothing AndAlso TypeOf Controllo2 Is ChartControl Then
                ch = Controllo2
                ' The chart is identified by its AccessibleDescription rather than its Tag.
                L.IDControllo2 = ch.AccessibleDescription
                L.Layout2 = LayoutHelper.GetStreamLayout(ch).ToArray
            End If
            L.Layout1 = LayoutHelper.GetStreamLayout(c).ToArray
        ElseIf TypeOf Controllo1 Is DevExpress.XtraTreeList.TreeList Then
            Dim c As DevExpress.XtraTreeList.TreeList = Controllo1
            L.Layout1 = LayoutHelper.GetStreamLayout(c).ToArray
        End If
        If Not L Is Nothing AndAlso Not TypeOf L Is LayoutSconosciuto Then
            ' Yes renames and saves, No saves under the old name, Cancel discards the whole
            ' update. An invalid new name keeps the old name but still saves.
            Dim res As DialogResult = XtraMessageBox.Show("Rinominare il layout (in aggiunta al salvataggio)?", "Layout", MessageBoxButtons.YesNoCancel)
            If Not res = Windows.Forms.DialogResult.Cancel Then
                If res = Windows.Forms.DialogResult.Yes Then
                    Dim nuovoNome As String = GetNomeLayout("Rinomina layout - " & L.Descrizione, "Inserire il nuovo nome", "")
                    If Not String.IsNullOrWhiteSpace(nuovoNome) Then
                        L.Descrizione = nuovoNome.Trim()
                    End If
                End If
                ServiziLayout.Aggiorna(L)
                ' The selected value in Lke is left unchanged, so the refreshed list still shows
                ' the same Id.
                Me.PopolaLayout()
            End If
        End If
    End Sub

    Private Function GetNomeLayout(ByVal titolo As String, ByVal msg As String, ByVal rispostaDiDefault As String) As String
        ' Returns the trimmed name, or Nothing when the user cancels or the text is blank or
        ' reserved. Callers treat Nothing as an invalid name.
        Dim result As String = Nothing
        Dim textEditor As New TextEdit
        Dim inputBoxArgs As New XtraInputBoxArgs()
        ' XtraInputBoxArgs configuration code.
        inputBoxArgs.Buttons = New DialogResult() {DialogResult.OK, DialogResult.Cancel}
        inputBoxArgs.Caption = titolo
        inputBoxArgs.DefaultResponse = rispostaDiDefault
        inputBoxArgs.Editor = textEditor
        ' Owning the dialog by this control keeps it modal over the form that hosts the control.
        inputBoxArgs.Owner = Me
        inputBoxArgs.Prompt = msg
        Dim InputResult = XtraInputBox.Show(inputBoxArgs)
        If Not InputResult Is Nothing AndAlso TypeOf InputResult Is String AndAlso Not String.IsNullOrWhiteSpace(CStr(InputResult)) AndAlso ValidaNomeLayout(CStr(InputResult)) Then
            result = CStr(InputResult).Trim()
        End If
        Return result
    End Function

    Private Sub SalvaConNome(Nome As String)
        ' Nothing comes back for an unsupported control type, and then nothing is saved.
        Dim L As Core.Layout = BuildLayoutInstance(Nome)
        If Not L Is Nothing Then
            Try
                ServiziLayout.Salva(L)
                ' The Id is read after Salva, so it holds whatever the service left on the
                ' instance. Selecting it after the reload fires EditValueChanged and applies the
                ' new layout.
                Dim iID As Integer = L.Id
                Me.PopolaLayout()
                Lke.EditValue = iID
            Catch ex As Exception
                ' Errors are shown here with full details instead of propagating to the button
                ' handler.
                MessageBox.Show(ex.ToString(), "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Captures the current state of the control as a named layout owned by the current user. The
    ''' pivot branch passes the chart, or Nothing when no chart is attached.
    ''' </summary>
    Private Function BuildLayoutInstance(Nome As String) As Core.Layout
        Dim L As Core.Layout = Nothing
        If TypeOf Controllo1 Is GridControl Then
            Dim c As GridControl = Controllo1
            L = LayoutHelper.GetLayout(DXLayoutHelperDB.enTipoLayout.ConNome, Me.IdForm, c, Me.CodiceUtente, Nome)
        ElseIf TypeOf Controllo1 Is PivotGridControl Then
            Dim c As PivotGridControl = Controllo1
            Dim ch As ChartControl = Nothing
            If Not Controllo2 Is Nothing AndAlso TypeOf Controllo2 Is ChartControl Then
                ch = Controllo2
            End If
            L = LayoutHelper.GetLayout(DXLayoutHelperDB.enTipoLayout.ConNome, Me.IdForm, c, ch, Me.CodiceUtente, Nome)
        ElseIf TypeOf Controllo1 Is DevExpress.XtraTreeList.TreeList Then
            Dim c As DevExpress.XtraTreeList.TreeList = Controllo1
            L = LayoutHelper.GetLayout(DXLayoutHelperDB.enTipoLayout.ConNome, Me.IdForm, c, Me.CodiceUtente, Nome)
        End If
        Return L
    End Function

    Private Sub Elimina()
        Dim L As Core.Layout = GetCurrentLayout()
        If Not L Is Nothing Then
            If XtraMessageBox.Show("Attenzione, si desidera eliminare definitivamente il layout corrente?.", "Eliminazione layout", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                ' A public layout needs a second confirmation. Answering No to it cancels the
                ' delete even though the first answer was Yes.
                If L.Visibilita = Core.Layout.enVisibilita.Pubblica AndAlso XtraMessageBox.Show("Attenzione, il layout potrebbe essere utilizzato da altri utenti." & vbCrLf &
"Si desidera realmente eliminare?", "Eliminazione layout", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                    Return
                End If
                ServiziLayout.Elimina(L)
                ' After the reload the deleted Id is no longer in the list, so GetCurrentLayout
                ' finds nothing for it.
                Me.PopolaLayout()
            End If
        End If
    End Sub

    Private Function GetCurrentLayout() As Core.Layout
        ' Searches only the bound list, so a layout hidden by the filter is never returned.
        ' Nothing or -1 in EditValue gives an Id of 0 or -1.
        Return Me.bdsLayout.List.Cast(Of Core.Layout).Where(Function(l) l.Id = CInt(Lke.EditValue)).FirstOrDefault()
    End Function

    Public Sub ResetLayout()
        ' -1 is at or below zero, so Lke_EditValueChanged skips it and does not apply any stored
        ' layout on top of the original.
        Lke.EditValue = -1
        If TypeOf Controllo1 Is GridControl Then
            Dim c As GridControl = Controllo1
            ' The True argument is passed to each DXLayoutHelperFS loader. The chart is reloaded
            ' only when one is attached.
            DXLayoutHelperFS.CaricaLayoutGriglia(Me.Form, c, True)
        ElseIf TypeOf Controllo1 Is PivotGridControl Then
            Dim c As PivotGridControl = Controllo1
            DXLayoutHelperFS.CaricaLayoutPivot(Me.Form, c, True)
            If Not Controllo2 Is Nothing AndAlso TypeOf Controllo2 Is ChartControl Then
                Dim ch As ChartControl = Nothing
                ch = Controllo2
                DXLayoutHelperFS.CaricaLayoutChart(Me.Form, ch, True)
            End If
        ElseIf TypeOf Controllo1 Is DevExpress.XtraTreeList.TreeList Then
            Dim c As DevExpress.XtraTreeList.TreeList = Controllo1
            DXLayoutHelperFS.CaricaLayoutTreeList(Me.Form, c, True)
        End If
        ' "Originale" is the reserved name that ValidaNomeLayout refuses for saved layouts.
        RaiseEvent LayoutCaricato("Originale")
    End Sub

    Private Sub ImpostaComeDefault()
        Dim l As Core.Layout = GetCurrentLayout()
        If Not l Is Nothing Then
            ' The default is set per user and is the one ApplicaLayoutPredefinito later asks the
            ' service for. The list is not reloaded.
            ServiziLayout.SetDefault(CodiceUtente, l)
        End If
    End Sub

    Private Sub InvertiVisibilita()
        Dim l As Core.Layout = GetCurrentLayout()
        If Not l Is Nothing Then
            ' Confirmation is asked only when a public layout is about to become private. Going
            ' from private to public proceeds without asking.
            If l.Visibilita = Core.Layout.enVisibilita.Pubblica AndAlso XtraMessageBox.Show("Attenzione, il layout potrebbe essere utilizzato da altri utenti." & vbCrLf &
"Continuando il layout verrà nascosto a tali utenti." & vbCrLf &
"Si desidera continuare?", "Visibilità layout", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                Return
            End If
            ServiziLayout.InvertiVisibilita(l)
        End If
    End Sub

    Private Sub ApplicaLayout(lay As Core.Layout)
        ' Nothing and LayoutSconosciuto are ignored, and in that case no event is raised.
        If Not lay Is Nothing AndAlso Not TypeOf (lay) Is LayoutSconosciuto Then
            If TypeOf Controllo1 Is GridControl Then
                Dim c As GridControl = Controllo1
                LayoutHelper.ApplicaLayoutGriglia(lay, c)
            ElseIf TypeOf Controllo1 Is PivotGridControl Then
                Dim c As PivotGridControl = Controllo1
                Dim ch As ChartControl = Nothing
                If Not Controllo2 Is Nothing AndAlso TypeOf Controllo2 Is ChartControl Then
                    ' The chart is restored only when Layout2 holds more than one byte. Otherwise
                    ' ch stays Nothing and only the pivot is restored.
                    If Not lay.Layout2 Is Nothing AndAlso lay.Layout2.Length > 1 Then
                        ch = Controllo2
                    End If
                End If
                LayoutHelper.ApplicaLayoutPivot(lay, c, ch)
            ElseIf TypeOf Controllo1 Is DevExpress.XtraTreeList.TreeList Then
                Dim c As DevExpress.XtraTreeList.TreeList = Controllo1
                LayoutHelper.ApplicaLayoutTreeList(lay, c)
            End If
            ' Raised after every stored layout is applied, with its description as the name.
            RaiseEvent LayoutCaricato(lay.Descrizione)
        End If
    End Sub

    ''' <summary>
    ''' Evento scatenato sia alla modifica eseguita mediante digitazione che selezione.
    ''' </summary>
    Private Sub Lke_EditValueChanged(sender As Object, e As EventArgs) Handles Lke.EditValueChanged
        Dim L As Core.Layout
        ' Only positive Ids are applied, which filters out the cleared value and the -1 set by
        ' ResetLayout.
        If Not Lke.EditValue Is Nothing AndAlso CInt(Me.Lke.EditValue) > 0 Then
            L = GetCurrentLayout()
            ApplicaLayout(L)
        End If
    End Sub

    Private Sub uscLayout_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the control exactly as tall as the lookup editor.
        Me.Height = Lke.Height
    End Sub

    ''' <summary>
    ''' Carries the name of the applied layout, or "Originale" after ResetLayout.
    ''' </summary>
    Public Event LayoutCaricato(nomeLayout As String)

    Private Sub Lke_KeyUp(sender As Object, e As KeyEventArgs) Handles Lke.KeyUp
        'I controlli ctrl e shift sono passati spontaneamente... (per ora attivo solo questi tasti più acc!)
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.E
                    EsportaSuFile()
                Case Keys.I
                    ImportaDaFile()
            End Select


        End If
    End Sub

    Private Sub EsportaSuFile()
        Try
            Dim l = Me.GetCurrentLayout()
            ' Exporting needs a real stored layout selected. The file name defaults to its
            ' description.
            If l Is Nothing OrElse TypeOf (l) Is LayoutSconosciuto Then
                Return
            End If
            XtraSaveFileDialog1.FileName = l.Descrizione
            If XtraSaveFileDialog1.ShowDialog() = DialogResult.OK Then
                Dim filePath As String = XtraSaveFileDialog1.FileName
                LayoutHelper.EsportaSuFile(l, filePath)
            End If
        Catch ex As Exception
            XtraMessageBox.Show(ex.ToString(), "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ImportaDaFile()
        Dim l As Core.Layout
        Dim inserimento As Boolean
        Try
            If XtraOpenFileDialog1.ShowDialog() = DialogResult.OK Then
                ' The file must contain a JSON-serialized Layout. A data-annotations
                ' ValidationException is shown as a short message rather than a full trace.
                l = ObjectUtils.JsonDeserialize(Of Core.Layout)(File.ReadAllText(XtraOpenFileDialog1.FileName))
                Dim ll = Me.GetCurrentLayout()
                ' With no valid selection the import becomes an insert. ll is built from the live
                ' control with an empty name, only to supply the control ids passed below.
                If ll Is Nothing OrElse TypeOf (ll) Is LayoutSconosciuto Then
                    inserimento = True
                    ' -1 is the same non-positive value used elsewhere for "no stored layout".
                    l.Id = -1
                    ll = Me.BuildLayoutInstance("")
                ElseIf XtraMessageBox.Show($"Si conferma la sovrascrittura del layout {ll.Descrizione} ?", "Layout", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    l.Id = ll.Id
                Else
                    Return
                End If
                ' The prompt offers the imported description as the default. Cancelling or
                ' entering an invalid name aborts the whole import without saving.
                Dim NomeLayout As String = Me.GetNomeLayout("Nome layout", "Inserire il nome del layout", l.Descrizione)
                If Not String.IsNullOrWhiteSpace(NomeLayout) Then
                    l.Descrizione = NomeLayout
                    LayoutHelper.ImportaDaFile(l, IdForm, ll.IDControllo1, ll.IDControllo2, CodiceUtente)
                    ' The list is reloaded either way. An insert then selects the new Id. An
                    ' overwrite applies the imported layout directly, since the selection does not
                    ' change.
                    Me.PopolaLayout()
                    If inserimento Then
                        Lke.EditValue = l.Id
                    Else
                        ApplicaLayout(l)
                    End If
                End If
            End If
        Catch vex As System.ComponentModel.DataAnnotations.ValidationException
            XtraMessageBox.Show(vex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Exception
            XtraMessageBox.Show(ex.ToString(), "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Property NullValuePrompt() As String
        Get
            ' Passes straight through to the editor's prompt text, which is shown while no layout
            ' is selected.
            Return Lke.Properties.NullValuePrompt
        End Get
        Set(ByVal value As String)
            Lke.Properties.NullValuePrompt = value
        End Set
    End Property

    ''' <summary>
    ''' Tells the designer not to serialize the value when it is False.
    ''' </summary>
    <DefaultValue(False)>
    Public Property NullValuePromptShowForEmptyValue() As Boolean
        Get
            Return Lke.Properties.NullValuePromptShowForEmptyValue
        End Get
        Set(ByVal value As Boolean)
            Lke.Properties.NullValuePromptShowForEmptyValue = value
        End Set
    End Property

    Public ReadOnly Property GetSelectedLayoutName() As String
        Get
            ' Returns the description of the selected layout, or an empty string when nothing is
            ' selected or the selection is not in the bound list.
            Dim result As Layout = Me.GetCurrentLayout
            If result IsNot Nothing Then
                GetSelectedLayoutName = result.Descrizione
            Else
                GetSelectedLayoutName = String.Empty
            End If
        End Get
    End Property
End Class
End Namespace
