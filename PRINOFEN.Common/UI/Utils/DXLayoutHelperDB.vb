' Saves and restores the layouts of the DevExpress grids, pivot grids with their linked charts,
' and tree lists found anywhere on a WinForms form, through an IServiziLayout keyed by the form's
' Tag and a user code. Salva and Carica first reload the shared Layouts list for the form, then
' walk the control tree recursively and match each tagged control's Tag against a record's
' IDControllo1. Saving builds a Layout with GetLayout and GetStreamLayout and reuses a matching
' record's Id, while loading feeds the stored bytes to the Applica methods. Controls without a Tag
' are neither saved nor restored.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports PRINOFEN.Common.AppFX.Utils
Imports PRINOFEN.Common.Core
Imports PRINOFEN.Common.Servizi
Imports Layout = PRINOFEN.Common.Core.Layout

Namespace UI.Utils
''' <summary>
''' Renamed DXLayoutHelper in DXLayoutHelperDB to not conflict with DXLayoutHelper
''' </summary>
Public Class DXLayoutHelperDB
    'Tutti questi dove andare
    '- Salva Filtri FTR
    '- Layout di Pivot e PivotChart PVT
    '- Layout di TreeList TRL
    '- Layout di Grids GRD

    Enum enTipoLayout
        ''' <summary>
        ''' Ultimo gives the record the fixed description "Ultimo", while ConNome takes the
        ''' description passed by the caller.
        ''' </summary>
        Ultimo
        ConNome
    End Enum

    ''' <summary>
    ''' Service used both to read a form's records for the user and to persist each built Layout.
    ''' </summary>
    Private ServiziLayout As IServiziLayout
    Private CodiceUtente As String = String.Empty
    ''' <summary>
    ''' Records for the current form and user, replaced by every Salva or Carica whose form has a
    ''' Tag. When the form has no Tag, the list keeps whatever an earlier call loaded; on a new
    ''' instance it starts empty, so nothing matches.
    ''' </summary>
    Private Layouts As IList(Of Layout) = New List(Of Layout)

    ''' <summary>
    ''' Usa serializzatore personalizzato per le Gridview Figlie per salvare i Layout. E' più lento, ma più efficace.
    ''' </summary>
    ''' <remarks></remarks>
    Private _PerGriglieUsaSerializzatorePersonalizzato As Boolean = False


    ''' <summary>
    ''' Lista di griglie da escludere dal salvataggio e dal caricamento.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property GriglieEscluse As IList(Of GridControl) = New List(Of GridControl)
    ''' <summary>
    ''' Lista di TreeList da escludere dal salvataggio e dal caricamento.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TreeListEsclusi As IList(Of DevExpress.XtraTreeList.TreeList) = New List(Of DevExpress.XtraTreeList.TreeList)

    ''' <summary>
    ''' DXLayourHelperDB nuovo Costruttore
    ''' </summary>
    ''' <param name="perGriglieUsaSerializzatorePersonalizzato">Usa serializzatore personalizzato per le Gridview Figlie per salvare i Layout. E' più lento, ma più efficace.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal serv As IServiziLayout, ByVal codUte As String, ByVal perGriglieUsaSerializzatorePersonalizzato As Boolean)
        ' The flag chooses GridLayoutSerializer over the view's own methods for every ColumnView,
        ' both when saving and when restoring. It also turns off RemoveOldColumns in
        ' GetGridOptionLayout.
        ServiziLayout = serv
        CodiceUtente = codUte
        Me._PerGriglieUsaSerializzatorePersonalizzato = perGriglieUsaSerializzatorePersonalizzato
    End Sub

    ''' <summary>
    ''' Defaults to the views' built-in layout serialization.
    ''' </summary>
    Public Sub New(ByVal serv As IServiziLayout, ByVal codUte As String)
        Me.New(serv, codUte, False)
    End Sub


#Region "Routine PUBBLICHE"

    ''' <summary>
    ''' Grids are saved first, then pivots, then tree lists, and each control's record is written to
    ''' the service at once. When salvaFiltri is False, column filters are cleared on the live
    ''' GridViews, not only in the saved copy.
    ''' </summary>
    Public Sub Salva(ByVal frm As Form, ByVal salvaFiltri As Boolean)

        If frm.Tag IsNot Nothing Then
            Layouts = ServiziLayout.GetByFormID(frm.Tag.ToString, CodiceUtente)
        End If
        SalvaLayoutGriglie(frm, salvaFiltri)
        SalvaLayoutPivot(frm)
        SalvaLayoutTreeList(frm)

    End Sub

    ''' <summary>
    ''' Same as Salva(frm, False): column filters are always cleared before saving.
    ''' </summary>
    Public Sub Salva(ByVal frm As Form)

        If frm.Tag IsNot Nothing Then
            Layouts = ServiziLayout.GetByFormID(frm.Tag.ToString, CodiceUtente)
        End If
        SalvaLayoutGriglie(frm, False)
        SalvaLayoutPivot(frm)
        SalvaLayoutTreeList(frm)

    End Sub

    ''' <summary>
    ''' Reloads the records and then applies them to grids, pivots and tree lists in that order.
    ''' </summary>
    Public Sub Carica(ByVal frm As Form)

        If frm.Tag IsNot Nothing Then
            Layouts = ServiziLayout.GetByFormID(frm.Tag.ToString, CodiceUtente)
        End If
        CaricaLayoutGriglie(frm)
        CaricaLayoutPivot(frm)
        CaricaLayoutTreeList(frm)

    End Sub

    ''' <summary>
    ''' Charts are collected only when the form has pivots. Unlike grids, a pivot's record is found
    ''' by Tag alone, without checking CodiceUtenteCreazione.
    ''' </summary>
    Private Sub CaricaLayoutPivot(ByVal frm As Form)
        If frm.Tag IsNot Nothing Then
            Dim pivots As New List(Of PivotGridControl)
            Dim Lay As Layout


            GetPivot(frm, pivots)

            If pivots.Any Then

                Dim charts As New List(Of DevExpress.XtraCharts.ChartControl)
                GetChart(frm, charts)

                If Layouts.Count > 0 Then
                    Dim pivot As PivotGridControl
                    Dim chart As DevExpress.XtraCharts.ChartControl

                    For i As Integer = 0 To pivots.Count - 1
                        pivot = pivots.ElementAt(i)
                        ' A pivot with no Tag has no layout to match and is skipped, as grids are.
                        If pivot.Tag Is Nothing Then Continue For
                        Dim tagname = pivot.Tag.ToString
                        ' When several records share the Tag, the first one in the list is used.
                        Lay = Layouts.Where(Function(l) l.IDControllo1 = tagname).FirstOrDefault
                        ' The chart is paired through its AccessibleDescription, which must equal
                        ' the layout's IDControllo2. The null test inside the lambda leaves chart
                        ' as Nothing when no layout matched.
                        chart = charts.Where(Function(cha) Lay IsNot Nothing AndAlso cha.AccessibleDescription = Lay.IDControllo2).FirstOrDefault
                        ApplicaLayoutPivot(Lay, pivot, chart)
                    Next

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the pivot loading path, but with no chart. A tree whose Tag matches no record passes
    ''' Nothing to ApplicaLayoutTreeList, which then does nothing.
    ''' </summary>
    Private Sub CaricaLayoutTreeList(ByVal frm As Form)
        If frm.Tag IsNot Nothing Then
            Dim trees As New List(Of DevExpress.XtraTreeList.TreeList)
            Dim Lay As Layout

            GetTreeList(frm, trees)

            If trees.Any AndAlso Layouts.Count > 0 Then

                Dim tree As DevExpress.XtraTreeList.TreeList

                For i As Integer = 0 To trees.Count - 1
                    tree = trees.ElementAt(i)
                    ' A tree list with no Tag has no layout to match and is skipped, as grids are.
                    If tree.Tag Is Nothing Then Continue For
                    Dim tagname = tree.Tag.ToString
                    Lay = Layouts.Where(Function(l) l.IDControllo1 = tagname).FirstOrDefault
                    ApplicaLayoutTreeList(Lay, tree)
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Grids need both a matching Tag and a record created by this user. Only grids that found a
    ''' record reach ApplicaLayoutGriglia.
    ''' </summary>
    Private Sub CaricaLayoutGriglie(ByVal frm As Form)
        Dim grids As New List(Of GridControl)
        Dim Lay As Layout
        Dim gc As GridControl

        GetGriglie(frm, grids)

        If grids.Any AndAlso frm.Tag IsNot Nothing AndAlso Layouts.Count > 0 Then

            For i As Integer = 0 To grids.Count - 1
                gc = grids.ElementAt(i)
                If gc.Tag IsNot Nothing Then
                    ' The plain And evaluates both comparisons for every record.
                    Lay = Layouts.Where(Function(l) l.IDControllo1 = gc.Tag.ToString And l.CodiceUtenteCreazione = CodiceUtente).FirstOrDefault
                    If Lay IsNot Nothing Then
                        ApplicaLayoutGriglia(Lay, gc)
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Restores the pivot from Layout1 with the pivot options. The chart is loaded only when the
    ''' record names a second control, a chart was paired, and Layout2 holds bytes. Layout1 and
    ''' IDControllo2 must not be Nothing, since a MemoryStream cannot wrap Nothing and Length is
    ''' read directly.
    ''' </summary>
    Public Sub ApplicaLayoutPivot(ByVal lay As Layout, ByVal pivot As PivotGridControl, ByVal chart As DevExpress.XtraCharts.ChartControl)

        If lay IsNot Nothing Then
            Dim op As PivotGridOptionsLayout = GetPivotOptionLayout()
            Dim bts As Byte()
            If pivot.Tag IsNot Nothing Then
                If lay IsNot Nothing Then
                    bts = lay.Layout1
                    Using ms As New IO.MemoryStream(bts)

                        pivot.RestoreLayoutFromStream(ms, op)

                    End Using
                    If lay.IDControllo2.Length > 0 Then
                        If chart IsNot Nothing Then
                            If lay.Layout2 IsNot Nothing Then
                                bts = lay.Layout2
                                Using ms As New IO.MemoryStream(bts)

                                    chart.LoadFromStream(ms)

                                End Using
                                ' Set after loading so the chart ends up bound to this pivot.
                                ' SalvaLayoutPivot finds the chart again through this binding.
                                chart.DataSource = pivot
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' After restoring Layout1, SetTreeListAfterLayoutRestore makes any restored find text visible
    ''' and active again.
    ''' </summary>
    Public Sub ApplicaLayoutTreeList(ByVal lay As Layout, ByVal treeLst As DevExpress.XtraTreeList.TreeList)

        If lay IsNot Nothing Then
            Dim opTreeList As OptionsLayoutTreeList = GetTreeListOptionsLayout()
            Dim bts As Byte()
            If treeLst.Tag IsNot Nothing Then
                If lay IsNot Nothing Then
                    bts = lay.Layout1
                    Using ms As New IO.MemoryStream(bts)
                        treeLst.RestoreLayoutFromStream(ms, opTreeList)
                    End Using
                    SetTreeListAfterLayoutRestore(treeLst)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each non-detail view with a Tag is matched to the LayoutFiglio carrying the same
    ''' IdControllo. Views without a matching child keep their current layout. ToList takes a
    ''' snapshot of the views before any of them is restored. For example, a main view tagged
    ''' "gvMain" and a level view tagged "gvDet" are each restored from their own bytes.
    ''' </summary>
    Public Sub ApplicaLayoutGriglia(ByVal lay As Layout, ByVal griglia As GridControl)
        If lay IsNot Nothing Then
            Dim opv As OptionsLayoutGrid = GetGridOptionLayout()
            Dim bts As Byte()
            'Salvo Layout, Filtri e larghezze, ordine colonne e eventuali condizionalità. No Gruppi...
            For Each view As BaseView In griglia.ViewCollection.Where(Function(v) Not v.IsEditing And Not v.IsDetailView).ToList()

                'Se la view non ha tag, non può essere serializzata. Non serve nemmeno proseguire perchè se non ha una tag non serve al fine di serializzatzione.
                If view.Tag IsNot Nothing Then

                    Dim gvl = lay.Figli.Where(Function(L) L.IdControllo = view.Tag.ToString).FirstOrDefault
                    If gvl IsNot Nothing Then
                        bts = gvl.Layout1
                        Using ms As New IO.MemoryStream(bts)

                            'Carico Layout nella griglia derivata da GridView
                            If _PerGriglieUsaSerializzatorePersonalizzato And TypeOf (view) Is ColumnView Then
                                ' This path skips SetGridViewAfterLayoutRestore, so the find panel
                                ' is not reopened here.
                                GridLayoutSerializer.RestoreLayout(CType(view, ColumnView), ms, opv)
                            Else
                                view.RestoreLayoutFromStream(ms, opv)
                                SetGridViewAfterLayoutRestore(view)
                            End If

                        End Using
                    End If
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' A view without a Tag still produces a LayoutFiglio, but one with no IdControllo and no
    ''' bytes. ApplicaLayoutGriglia skips untagged views, so such a child is never restored.
    ''' </summary>
    Private Function getLayoutFiglio(ByVal gv As DevExpress.XtraGrid.Views.Base.BaseView) As LayoutFiglio
        Dim lf As New LayoutFiglio
        Dim stream As IO.MemoryStream
        If gv.Tag IsNot Nothing Then
            lf.IdControllo = gv.Tag.ToString
            stream = GetStreamLayout(gv)
            lf.Layout1 = stream.ToArray
        End If
        Return lf
    End Function

    ''' <summary>
    ''' The grid's bytes live only in Figli, one child per view that is neither editing nor a detail
    ''' clone. Layout1 and IDControllo2 are not set. idFrm must not be Nothing, and IDForm keeps its
    ''' default when idFrm is empty.
    ''' </summary>
    Public Function GetLayout(ByVal tipo As enTipoLayout, ByVal idFrm As String, ByVal gc As GridControl, ByVal codUte As String, ByVal descrizione As String) As Layout
        Dim Lay As New Layout

        If gc.Tag IsNot Nothing Then Lay.IDControllo1 = gc.Tag.ToString

        If idFrm.Length > 0 Then Lay.IDForm = idFrm

        For Each vista As BaseView In gc.ViewCollection.Where(Function(v) Not v.IsEditing And Not v.IsDetailView)
            Lay.Figli.Add(getLayoutFiglio(vista))
        Next

        Lay.Visibilita = Layout.enVisibilita.Privata

        Lay.CodiceUtenteCreazione = codUte

        ' There is no Case Else, so any other value leaves Descrizione at its default.
        Select Case tipo
            Case enTipoLayout.Ultimo
                Lay.Descrizione = "Ultimo"
            Case enTipoLayout.ConNome
                Lay.Descrizione = descrizione
        End Select

        Return Lay
    End Function

    ''' <summary>
    ''' The chart's id and bytes are stored only when the pivot has a Tag and a chart was supplied.
    ''' Layout1 always holds the pivot's bytes.
    ''' </summary>
    Public Function GetLayout(ByVal tipo As enTipoLayout, ByVal idFrm As String, ByVal piv As PivotGridControl, ByVal chart As DevExpress.XtraCharts.ChartControl, ByVal codUte As String, ByVal descrizione As String) As Layout
        Dim Lay As New Layout

        'salvo Layout
        If piv.Tag IsNot Nothing Then
            Lay.IDControllo1 = piv.Tag.ToString
            If chart IsNot Nothing Then
                ' AccessibleDescription serves as the chart's identifier, and CaricaLayoutPivot
                ' matches on it.
                Lay.IDControllo2 = chart.AccessibleDescription
                Lay.Layout2 = GetStreamLayout(chart).ToArray
            End If
        End If

        If idFrm.Length > 0 Then Lay.IDForm = idFrm

        Select Case tipo
            Case enTipoLayout.Ultimo
                Lay.Descrizione = "Ultimo"
            Case enTipoLayout.ConNome
                Lay.Descrizione = descrizione
        End Select

        Dim ms As IO.MemoryStream = GetStreamLayout(piv)
        Lay.Layout1 = ms.ToArray

        Lay.Visibilita = Layout.enVisibilita.Privata

        Lay.CodiceUtenteCreazione = codUte

        Return Lay
    End Function

    ''' <summary>
    ''' Same shape as the pivot overload, with the tree list's bytes in Layout1 and no second
    ''' control.
    ''' </summary>
    Public Function GetLayout(ByVal tipo As enTipoLayout, ByVal idFrm As String, ByVal tree As DevExpress.XtraTreeList.TreeList, ByVal codUte As String, ByVal descrizione As String) As Layout
        Dim Lay As New Layout

        'salvo Layout
        If tree.Tag IsNot Nothing Then
            Lay.IDControllo1 = tree.Tag.ToString
        End If

        If idFrm.Length > 0 Then Lay.IDForm = idFrm

        Select Case tipo
            Case enTipoLayout.Ultimo
                Lay.Descrizione = "Ultimo"
            Case enTipoLayout.ConNome
                Lay.Descrizione = descrizione
        End Select

        Dim ms As IO.MemoryStream = GetStreamLayout(tree)
        Lay.Layout1 = ms.ToArray

        Lay.Visibilita = Layout.enVisibilita.Privata

        Lay.CodiceUtenteCreazione = codUte

        Return Lay
    End Function


    ''' <summary>
    ''' The stream is rewound after writing so callers can read it from the start. ToArray copies
    ''' the whole content whatever the position.
    ''' </summary>
    Public Function GetStreamLayout(ByVal gv As DevExpress.XtraGrid.Views.Base.BaseView) As IO.MemoryStream
        Dim ms As New IO.MemoryStream
        Dim oplay = GetGridOptionLayout()


        ms.Seek(0, IO.SeekOrigin.Begin)

        'Carico Layout nella griglia derivata da GridView
        If _PerGriglieUsaSerializzatorePersonalizzato And TypeOf (gv) Is ColumnView Then
            GridLayoutSerializer.SaveLayout(CType(gv, ColumnView), ms, oplay)

        Else
            gv.SaveLayoutToStream(ms, oplay)
        End If

        ms.Seek(0, IO.SeekOrigin.Begin)

        Return ms

    End Function

    ''' <summary>
    ''' Writes with the pivot options and returns the stream rewound to position zero.
    ''' </summary>
    Public Function GetStreamLayout(ByVal piv As PivotGridControl) As IO.MemoryStream

        Dim ms As New IO.MemoryStream
        Dim op = GetPivotOptionLayout()


        ms.Seek(0, IO.SeekOrigin.Begin)
        piv.SaveLayoutToStream(ms, op)
        ms.Seek(0, IO.SeekOrigin.Begin)

        Return ms

    End Function

    ''' <summary>
    ''' Writes with the tree list options and returns the stream rewound to position zero.
    ''' </summary>
    Public Function GetStreamLayout(ByVal tree As DevExpress.XtraTreeList.TreeList) As IO.MemoryStream

        Dim ms As New IO.MemoryStream
        Dim op = GetTreeListOptionsLayout()


        ms.Seek(0, IO.SeekOrigin.Begin)
        tree.SaveLayoutToStream(ms, op)
        ms.Seek(0, IO.SeekOrigin.Begin)

        Return ms

    End Function

    ''' <summary>
    ''' The chart is saved whole, with no options object, and the stream is rewound for the caller.
    ''' </summary>
    Public Function GetStreamLayout(ByVal chart As DevExpress.XtraCharts.ChartControl) As IO.MemoryStream

        Dim ms As New IO.MemoryStream


        chart.SaveToStream(ms)
        ms.Seek(0, IO.SeekOrigin.Begin)

        Return ms

    End Function

#End Region

    ''' <summary>
    ''' Editors are closed on every view of every found grid, including detail views, so pending
    ''' edits are committed first. Filters are cleared before any Tag check, which means untagged
    ''' grids are affected too.
    ''' </summary>
    Private Sub SalvaLayoutGriglie(ByVal frm As Form, ByVal salvaFiltri As Boolean)
        Dim grids As New List(Of GridControl)

        GetGriglie(frm, grids)


        Dim gv As BaseView

        Dim Lay As New Layout, tmpid As Integer = 0
        Dim idForm As String = String.Empty
        For Each gc In grids
            For j As Integer = 0 To gc.ViewCollection.Count - 1
                gv = gc.ViewCollection(j)
                gv.CloseEditor()
                If Not salvaFiltri Then
                    If TypeOf gv Is GridView Then
                        CType(gv, GridView).ClearColumnsFilter()
                    End If
                End If
            Next

            ' A form or grid with no Tag gives a layout that Carica never matches, so it is not saved.
            If frm.Tag Is Nothing OrElse gc.Tag Is Nothing Then Continue For
            idForm = frm.Tag.ToString
            Lay = GetLayout(enTipoLayout.Ultimo, idForm, gc, CodiceUtente, String.Empty)

            ' FirstOrDefault over Integer gives 0 when no record matches, so Lay keeps its default
            ' Id. For example, if this user's record for Tag "grdOrdini" has Id 42, then Lay.Id
            ' becomes 42.
            tmpid = Layouts.Where(Function(l) l.IDControllo1 = gc.Tag.ToString And l.CodiceUtenteCreazione = CodiceUtente).Select(Function(l) l.Id).FirstOrDefault
            If tmpid > 0 Then Lay.Id = tmpid
            ServiziLayout.Salva(Lay)

        Next

    End Sub

    ''' <summary>
    ''' Each pivot's chart is the one whose DataSource is that very pivot object. The existing Id is
    ''' looked up by Tag only, without the user check used for grids.
    ''' </summary>
    Private Sub SalvaLayoutPivot(ByVal frm As Form)

        Dim pivots As New List(Of PivotGridControl)
        GetPivot(frm, pivots)


        Dim Lay As New Layout, tmpid As Integer = 0
        Dim idForm As String = String.Empty
        Dim charts As New List(Of DevExpress.XtraCharts.ChartControl)
        GetChart(frm, charts)

        For Each piv In pivots
            piv.CloseEditor()

            ' As for grids, a form or pivot with no Tag is not saved.
            If frm.Tag Is Nothing OrElse piv.Tag Is Nothing Then Continue For
            idForm = frm.Tag.ToString

            Dim cha As DevExpress.XtraCharts.ChartControl = charts.Where(Function(c) c.DataSource Is piv).FirstOrDefault

            Lay = GetLayout(enTipoLayout.Ultimo, idForm, piv, cha, CodiceUtente, String.Empty)

            tmpid = Layouts.Where(Function(l) l.IDControllo1 = piv.Tag.ToString).Select(Function(l) l.Id).FirstOrDefault
            If tmpid > 0 Then Lay.Id = tmpid
            ServiziLayout.Salva(Lay)
        Next

    End Sub

    ''' <summary>
    ''' Editors are closed before serializing, and the existing Id is reused by Tag match.
    ''' </summary>
    Private Sub SalvaLayoutTreeList(ByVal frm As Form)

        Dim trees As New List(Of DevExpress.XtraTreeList.TreeList)
        GetTreeList(frm, trees)


        Dim Lay As New Layout, tmpid As Integer = 0
        Dim idForm As String = String.Empty

        For Each tree In trees
            tree.CloseEditor()

            ' As for grids, a form or tree list with no Tag is not saved.
            If frm.Tag Is Nothing OrElse tree.Tag Is Nothing Then Continue For
            idForm = frm.Tag.ToString
            Lay = GetLayout(enTipoLayout.Ultimo, idForm, tree, CodiceUtente, String.Empty)

            tmpid = Layouts.Where(Function(l) l.IDControllo1 = tree.Tag.ToString).Select(Function(l) l.Id).FirstOrDefault
            If tmpid > 0 Then Lay.Id = tmpid
            ServiziLayout.Salva(Lay)
        Next

    End Sub

    ''' <summary>
    ''' Walks the control tree depth first. For an excluded grid, Continue For also skips the
    ''' recursion into that grid's own child controls.
    ''' </summary>
    Private Sub GetGriglie(ByVal cnt As Control, ByRef griglie As List(Of GridControl))
        Dim Igriglia As GridControl
        For Each c As Control In cnt.Controls
            If TypeOf c Is GridControl Then
                Igriglia = CType(c, GridControl)
                If GriglieEscluse.Contains(Igriglia) Then Continue For
                griglie.Add(Igriglia)
            End If
            If c.HasChildren Then
                GetGriglie(c, griglie)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Unlike grids and tree lists, pivots have no exclusion list.
    ''' </summary>
    Private Shared Sub GetPivot(ByVal cnt As Control, ByRef pivots As List(Of PivotGridControl))

        For Each c As Control In cnt.Controls
            If TypeOf c Is PivotGridControl Then
                pivots.Add(CType(c, PivotGridControl))
            End If
            If c.HasChildren Then
                GetPivot(c, pivots)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same walk as GetGriglie, skipping the entries in TreeListEsclusi together with their
    ''' children.
    ''' </summary>
    Private Sub GetTreeList(ByVal cnt As Control, ByRef trees As List(Of DevExpress.XtraTreeList.TreeList))
        For Each c As Control In cnt.Controls
            If TypeOf c Is DevExpress.XtraTreeList.TreeList Then
                Dim tree As DevExpress.XtraTreeList.TreeList = CType(c, DevExpress.XtraTreeList.TreeList)
                If TreeListEsclusi.Contains(tree) Then Continue For
                trees.Add(tree)
            End If
            If c.HasChildren Then
                GetTreeList(c, trees)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Collects every chart on the form. Pairing with a pivot is done later, by DataSource when
    ''' saving and by AccessibleDescription when loading.
    ''' </summary>
    Private Shared Sub GetChart(ByVal cnt As Control, ByRef charts As List(Of DevExpress.XtraCharts.ChartControl))

        For Each c As Control In cnt.Controls
            If TypeOf c Is DevExpress.XtraCharts.ChartControl Then
                charts.Add(CType(c, DevExpress.XtraCharts.ChartControl))
            End If
            If c.HasChildren Then
                GetChart(c, charts)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Stores column layout and data settings but no appearance or visual options. LayoutVersion is
    ''' set only when an entry assembly exists, since GetEntryAssembly can return Nothing. Columns
    ''' missing from a saved layout are always added, and columns absent from it are removed only in
    ''' standard mode.
    ''' </summary>
    Private Function GetGridOptionLayout() As OptionsLayoutGrid
        Dim op As New OptionsLayoutGrid

        If Reflection.Assembly.GetEntryAssembly IsNot Nothing Then
            op.LayoutVersion = Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString
        End If
        op.Columns.AddNewColumns = True
        op.Columns.RemoveOldColumns = Not _PerGriglieUsaSerializzatorePersonalizzato

        op.Columns.StoreAllOptions = False
        op.Columns.StoreAppearance = False
        op.Columns.StoreLayout = True
        op.StoreAllOptions = False
        op.StoreAppearance = False
        op.StoreDataSettings = True
        op.StoreVisualOptions = False
        Return op
    End Function

    ''' <summary>
    ''' Same choices as the grid options, except that old columns are always removed and no
    ''' LayoutVersion is set.
    ''' </summary>
    Private Function GetPivotOptionLayout() As PivotGridOptionsLayout

        Dim op As New PivotGridOptionsLayout() With {.StoreAllOptions = False, .StoreAppearance = False, .StoreDataSettings = True, .StoreVisualOptions = False}

        op.Columns.AddNewColumns = True
        op.Columns.RemoveOldColumns = True
        op.Columns.StoreAllOptions = False
        op.Columns.StoreAppearance = False
        op.Columns.StoreLayout = True


        Return op
    End Function

    ''' <summary>
    ''' Unlike grids and pivots, all column options are stored here, along with column layout and
    ''' data settings.
    ''' </summary>
    Private Function GetTreeListOptionsLayout() As OptionsLayoutTreeList

        Dim op As New OptionsLayoutTreeList() With {.StoreAllOptions = False, .StoreAllColumnsOptions = DefaultBoolean.True, .StoreColumnsLayout = DefaultBoolean.True, .AddNewColumns = True, .RemoveOldColumns = True, .StoreAppearance = False, .StoreDataSettings = DefaultBoolean.True}

        Return op
    End Function

    ''' <summary>
    ''' File.Delete does nothing when the file does not exist, so the JSON is always written to a
    ''' fresh file.
    ''' </summary>
    Friend Sub EsportaSuFile(lay As Layout, percorsoCompletoFile As String)
        IO.File.Delete(percorsoCompletoFile)
        ObjectUtils.JsonSerialize(lay, percorsoCompletoFile)
    End Sub

    ''' <summary>
    ''' The form id, then IDControllo1, then IDControllo2 are checked in that order. The first
    ''' mismatch throws a ValidationException naming that field. On success, the record is
    ''' reassigned to the given user as private before it is saved.
    ''' </summary>
    Friend Sub ImportaDaFile(ByVal lay As Layout, ByVal idForm As String, ByVal idControllo1 As String, ByVal idControllo2 As String, ByVal codiceUtente As String)
        If lay.IDForm = idForm Then
            If lay.IDControllo1 = idControllo1 Then
                ' VB string equality treats Nothing and an empty string as equal, so a missing
                ' second id matches an empty one.
                If lay.IDControllo2 = idControllo2 Then
                    lay.CodiceUtenteCreazione = codiceUtente
                    lay.Visibilita = Layout.enVisibilita.Privata
                    ServiziLayout.Salva(lay)
                Else : Throw New System.ComponentModel.DataAnnotations.ValidationException("Id controllo 2 non corrispondente.")
                End If
            Else : Throw New System.ComponentModel.DataAnnotations.ValidationException("Id controllo 1 non corrispondente.")
            End If
        Else : Throw New System.ComponentModel.DataAnnotations.ValidationException("Id form non corrispondente.")
        End If

    End Sub

#Region "Concatenation Setting Filter"

    ''' <summary>
    ''' Restoring a layout can bring back find text while the find panel stays hidden. The panel is
    ''' shown only when there is text, so the active search is visible to the user.
    ''' </summary>
    Friend Shared Sub SetGridViewAfterLayoutRestore(gridView As BaseView)
        If TypeOf gridView Is ColumnView Then
            With CType(gridView, ColumnView)
                If Not .IsFindPanelVisible Then
                    If Not String.IsNullOrEmpty(.FindFilterText) Then
                        .ShowFindPanel()
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Redraws are suspended during the steps, and EndUpdate in Finally resumes them even if
    ''' filtering throws.
    ''' </summary>
    Friend Shared Sub SetTreeListAfterLayoutRestore(tree As DevExpress.XtraTreeList.TreeList)
        tree.BeginUpdate()
        Try
            With tree
                If Not .IsFindPanelVisible Then
                    If Not String.IsNullOrEmpty(.FindFilterText) Then
                        .ShowFindPanel()
                    End If
                End If
                'Concatenazione dei filtri
                Dim oldFindText As String = .FindFilterText
                ' Assigning a different value and then the old text back makes the restored text a
                ' fresh assignment before FilterNodes refilters the nodes.
                .FindFilterText = "§$§"
                .FindFilterText = oldFindText
                .FilterNodes()
            End With
        Finally
            tree.EndUpdate()
        End Try

    End Sub

#End Region

End Class
End Namespace
