' Saves and restores the layouts of DevExpress grids, pivot grids, charts and tree lists on a form
' as XML files, one folder per application and form type under the user's roaming application
' data. The bulk entry points walk the form's control tree recursively, collect every control of
' one kind, then build each file name from the form folder, the control's Tag or Name, the view's
' Tag or Name (or "Default"), and an "-Originale" or "-Ultimo" suffix. Loading silently does
' nothing when the folder or a file is missing, while saving creates the folder first. After a
' grid view or tree list is restored, DXLayoutHelperDB is called on it.
Imports System.IO
Imports System.Reflection
Imports DevExpress.Utils
Imports DevExpress.XtraCharts
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraTreeList

Namespace UI.Utils
Public Class DXLayoutHelperFS

    ''' <summary>
    ''' Root of every layout path, for example "C:\Users\x\AppData\Roaming\" followed by a fixed
    ''' two-level subfolder; it already ends in a backslash, so callers append without a separator.
    ''' </summary>
    Private Shared _CartellaSalvataggiolayout As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\BrabeNex\LayoutGriglie\"

    ''' <summary>
    ''' Restores the "-Originale" files in the order grids, then pivots with charts, then tree
    ''' lists; each kind is skipped when the form folder does not exist.
    ''' </summary>
    Public Shared Sub CaricaOriginale(frm As Form)
        CaricaLayoutGriglie(frm, True)
        CaricaLayoutPivots(frm, True)
        CaricaLayoutTreeLists(frm, True)
    End Sub

    ''' <summary>
    ''' Writes the "-Originale" files for every grid view, pivot, chart and tree list; grids are
    ''' saved with all options and with their column filters kept.
    ''' </summary>
    Public Shared Sub SalvaOriginale(frm As Form)
        SalvaLayoutGriglie(frm, True)
        SalvaLayoutPivot(frm, True)
        SalvaLayoutTreeLists(frm, True)
    End Sub

    ''' <summary>
    ''' Charts are loaded only inside the pivot branch, so a form with charts but no pivot grid gets
    ''' no chart restored.
    ''' </summary>
    Private Shared Sub CaricaLayoutPivots(frm As Form, layoutOriginale As Boolean)

        If Directory.Exists(GetCartellaFileLayout(frm)) Then
            Dim pivots As New List(Of PivotGridControl)
            GetPivot(frm, pivots)

            Dim charts As New List(Of ChartControl)
            GetChart(frm, charts)

            If pivots.Any Then
                ' One options object is built once and shared by every pivot on the form.
                Dim opt As OptionsLayoutGrid = GetPivotOptionLayout()

                Dim pivot As PivotGridControl
                For i As Integer = 0 To pivots.Count - 1
                    pivot = pivots.ElementAt(i)
                    CaricaLayoutPivot(frm, pivot, opt, layoutOriginale)
                Next

                For Each chart As ChartControl In charts
                    CaricaLayoutChart(frm, chart, layoutOriginale)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the pivots: nothing happens unless the form folder exists and at least one
    ''' tree list is found.
    ''' </summary>
    Private Shared Sub CaricaLayoutTreeLists(frm As Form, layoutOriginale As Boolean)

        If Directory.Exists(GetCartellaFileLayout(frm)) Then
            Dim treeLists As New List(Of TreeList)
            GetTreeLists(frm, treeLists)

            If treeLists.Any Then
                Dim opt As OptionsLayoutTreeList = GetTreeListOptionLayout()

                Dim treeList As TreeList
                For i As Integer = 0 To treeLists.Count - 1
                    treeList = treeLists.ElementAt(i)
                    CaricaLayoutTreeList(frm, treeList, opt, layoutOriginale)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' A missing file leaves the pivot as designed, with no exception.
    ''' </summary>
    Private Shared Sub CaricaLayoutPivot(frm As Form, piv As PivotGridControl, opt As OptionsLayoutGrid, layoutOriginale As Boolean)
        Dim fileName As String = GetNomeFileLayout(frm, piv, layoutOriginale)

        If (File.Exists(fileName)) Then
            piv.RestoreLayoutFromXml(fileName, opt)
        End If
    End Sub

    Private Shared Sub CaricaLayoutTreeList(frm As Form, tree As TreeList, opt As OptionsLayoutTreeList, layoutOriginale As Boolean)
        Dim fileName As String = GetNomeFileLayout(frm, tree, layoutOriginale)

        If (File.Exists(fileName)) Then
            tree.RestoreLayoutFromXml(fileName, opt)
            ' Run only after a successful restore, so a tree list with no saved file is not passed
            ' to it.
            DXLayoutHelperDB.SetTreeListAfterLayoutRestore(tree)
        End If
    End Sub

    ''' <summary>
    ''' Public entry for a single pivot; it builds a fresh options object on each call.
    ''' </summary>
    Public Shared Sub CaricaLayoutPivot(frm As Form, piv As PivotGridControl, layoutOriginale As Boolean)
        Dim opt As OptionsLayoutGrid = GetPivotOptionLayout()
        CaricaLayoutPivot(frm, piv, opt, layoutOriginale)
    End Sub

    Public Shared Sub CaricaLayoutTreeList(frm As Form, tree As TreeList, layoutOriginale As Boolean)
        Dim opt As OptionsLayoutTreeList = GetTreeListOptionLayout()
        CaricaLayoutTreeList(frm, tree, opt, layoutOriginale)
    End Sub

    ''' <summary>
    ''' A chart has no view, so its file name ends in ".Default" plus the suffix, e.g.
    ''' "chartVendite.Default-Ultimo.xml"; LoadFromFile takes no layout options.
    ''' </summary>
    Public Shared Sub CaricaLayoutChart(frm As Form, cha As ChartControl, layoutOriginale As Boolean)
        Dim fileName As String = GetNomeFileLayout(frm, cha, layoutOriginale)
        If (File.Exists(fileName)) Then
            cha.LoadFromFile(fileName)
        End If
    End Sub

    Private Shared Sub CaricaLayoutGriglie(frm As Form, layoutOriginale As Boolean)

        If Directory.Exists(GetCartellaFileLayout(frm)) Then
            Dim griglie As New List(Of GridControl)
            GetGriglie(frm, griglie)

            If griglie.Any Then
                ' The same flag picks both the file suffix and StoreAllOptions, so "-Originale"
                ' files are read with all column and view options and "-Ultimo" files with layout
                ' and data settings only.
                Dim opt As OptionsLayoutGrid = GetGridOptionLayout(layoutOriginale)

                Dim griglia As GridControl
                For i As Integer = 0 To griglie.Count - 1
                    griglia = griglie.ElementAt(i)
                    CaricaLayoutGriglia(frm, griglia, opt, layoutOriginale)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each view of the grid has its own file; views skipped by the filter below keep their current
    ''' layout.
    ''' </summary>
    Private Shared Sub CaricaLayoutGriglia(frm As Form, griglia As GridControl, opt As OptionsLayoutGrid, layoutOriginale As Boolean)
        Dim vie As ViewRepositoryCollection = griglia.ViewCollection

        ' Only the views that are neither being edited nor detail views, as they were when the loop starts.
        For Each view As BaseView In vie.Where(Function(v) v.IsEditing = False And v.IsDetailView = False).ToList()

            Try
                ' Example: grid Name "grdOrdini", view Name "gridView1", layoutOriginale False
                ' give the form folder plus "grdOrdini.gridView1-Ultimo.xml".
                Dim gridLayoutFileName As String = GetNomeFileLayout(frm, griglia, view, layoutOriginale)

                If (File.Exists(gridLayoutFileName)) Then
                    view.RestoreLayoutFromXml(gridLayoutFileName, opt)
                    DXLayoutHelperDB.SetGridViewAfterLayoutRestore(view)
                End If

            Catch ex As Exception
                Throw
            End Try
        Next
    End Sub

    Public Shared Sub CaricaLayoutGriglia(frm As Form, griglia As GridControl, layoutOriginale As Boolean)
        ' Public entry for a single grid; the options follow layoutOriginale exactly as in the
        ' bulk load.
        Dim opt As OptionsLayoutGrid = GetGridOptionLayout(layoutOriginale)
        CaricaLayoutGriglia(frm, griglia, opt, layoutOriginale)
    End Sub

    ''' <summary>
    ''' Pivots are saved before charts; both use the same form folder created below.
    ''' </summary>
    Private Shared Sub SalvaLayoutPivot(frm As Form, salvaLayoutOriginale As Boolean)

        Dim nomefile As String
        Dim cartella As String = GetCartellaFileLayout(frm)

        Dim pivots As New List(Of PivotGridControl)
        Dim charts As New List(Of ChartControl)

        GetChart(frm, charts)
        GetPivot(frm, pivots)

        ' The folder is created only when a pivot or a chart exists.
        If (pivots.Any OrElse charts.Any) AndAlso Not Directory.Exists(cartella) Then
            Directory.CreateDirectory(cartella)
        End If

        For Each pivot In pivots
            ' Commits any open cell edit so the saved layout reflects the current state.
            pivot.CloseEditor()
            nomefile = GetNomeFileLayout(frm, pivot, salvaLayoutOriginale)
            ' Options are rebuilt per pivot but are identical for all of them.
            Dim opt As OptionsLayoutGrid = GetPivotOptionLayout()
            pivot.SaveLayoutToXml(nomefile, opt)
        Next

        For Each chart In charts
            nomefile = GetNomeFileLayout(frm, chart, salvaLayoutOriginale)
            ' SaveToFile writes the whole chart, not just a layout subset, and overwrites an
            ' existing file.
            chart.SaveToFile(nomefile)
        Next
    End Sub

    Private Shared Sub SalvaLayoutTreeLists(frm As Form, salvaLayoutOriginale As Boolean)

        Dim nomefile As String
        Dim cartella As String = GetCartellaFileLayout(frm)

        Dim treeLists As New List(Of TreeList)
        GetTreeLists(frm, treeLists)

        ' The folder is created only when at least one tree list exists, so forms without any
        ' leave no empty folder.
        If treeLists.Any AndAlso Not Directory.Exists(cartella) Then
            Directory.CreateDirectory(cartella)
        End If

        For Each treeList In treeLists
            treeList.CloseEditor()
            nomefile = GetNomeFileLayout(frm, treeList, salvaLayoutOriginale)

            Dim opt As OptionsLayoutTreeList = GetTreeListOptionLayout()
            treeList.SaveLayoutToXml(nomefile, opt)
        Next
    End Sub

    ''' <summary>
    ''' Always saves filters (last argument True), so the active column filters are stored with the
    ''' layout.
    ''' </summary>
    Friend Shared Sub SalvaLayoutGriglie(frm As Form, salvaLayoutOriginale As Boolean)

        Dim cartella As String = GetCartellaFileLayout(frm)

        Dim griglie As New List(Of GridControl)
        GetGriglie(frm, griglie)

        If griglie.Any AndAlso Not Directory.Exists(cartella) Then
            Directory.CreateDirectory(cartella)
        End If

        ' One options object is shared by all grids; its StoreAllOptions follows the
        ' "-Originale"/"-Ultimo" choice.
        Dim opt As OptionsLayoutGrid = GetGridOptionLayout(salvaLayoutOriginale)

        For Each griglia As GridControl In griglie
            SalvaLayoutGriglia(frm, griglia, opt, salvaLayoutOriginale, True)
        Next
    End Sub

    ''' <summary>
    ''' Unlike the load, every view in ViewCollection is written, including detail views and views
    ''' being edited.
    ''' </summary>
    Private Shared Sub SalvaLayoutGriglia(frm As Form, grd As GridControl, opt As OptionsLayoutGrid, salvaLayoutOriginale As Boolean, salvaFiltri As Boolean)
        Dim i As Integer

        ' All editors are closed first so no view holds an uncommitted value while any view is
        ' being serialized.
        For i = 0 To grd.ViewCollection.Count - 1
            grd.ViewCollection(i).CloseEditor()
        Next

        For Each vie As BaseView In grd.ViewCollection
            ' With salvaFiltri False the live GridView loses its column filters, not just the
            ' saved copy.
            If Not salvaFiltri Then
                If TypeOf vie Is GridView Then
                    DirectCast(vie, GridView).ClearColumnsFilter()
                End If
            End If

            Dim fileName As String = GetNomeFileLayout(frm, grd, vie, salvaLayoutOriginale)

            ' The directory is checked again per file because a Tag or Name containing a backslash
            ' places the file in a subfolder of the form folder.
            Dim cartellaFile As String = Path.GetDirectoryName(fileName)

            If Not Directory.Exists(cartellaFile) Then
                Directory.CreateDirectory(cartellaFile)
            End If

            vie.SaveLayoutToXml(fileName, opt)
        Next
    End Sub

    <Obsolete("Usato solo da AlertManager")>
    Public Shared Sub SalvaLayoutGriglia(frm As Form, griglia As GridControl)
        ' Saves the "-Originale" files of one grid with all options and filters.
        Dim opt As OptionsLayoutGrid = GetGridOptionLayout(True)
        SalvaLayoutGriglia(frm, griglia, opt, True, True)
    End Sub

    ''' <summary>
    ''' Example: entry assembly "App" and form type "Ns.FrmOrdini" give
    ''' "...\BrabeNex\LayoutGriglie\App\Ns.FrmOrdini\". Without an entry assembly, the assembly
    ''' level is left out. All forms of the same type then share one folder.
    ''' </summary>
    Private Shared Function GetCartellaFileLayout(frm As Form) As String
        Dim nomeProgetto As String = String.Empty

        If Not Assembly.GetEntryAssembly Is Nothing Then
            nomeProgetto = Assembly.GetEntryAssembly.GetName.Name & "\"
        End If

        Dim nomeForm As String = frm.GetType.ToString

        Return _CartellaSalvataggiolayout & nomeProgetto & nomeForm & "\"
    End Function

    Private Shared Function GetNomeFileLayout(frm As Form, controllo1 As Control, vista As BaseView, layoutOriginale As Boolean) As String
        Dim nomeControllo1 As String
        ' A non-empty String Tag takes precedence over Name, so two controls with the same Tag
        ' write to the same file.
        If TypeOf controllo1.Tag Is String AndAlso CStr(controllo1.Tag) <> "" Then
            nomeControllo1 = CStr(controllo1.Tag)
        Else
            nomeControllo1 = controllo1.Name
        End If

        Dim nomeControllo2 As String

        ' Nothing comes from the overload used by pivots, charts and tree lists, giving the fixed
        ' part "Default".
        If vista Is Nothing Then
            nomeControllo2 = "Default"
        ElseIf TypeOf vista.Tag Is String AndAlso CStr(vista.Tag) <> "" Then
            nomeControllo2 = CStr(vista.Tag)
        Else
            nomeControllo2 = vista.Name
        End If

        Return GetNomeFileLayout(frm, nomeControllo1, nomeControllo2, layoutOriginale)
    End Function

    Private Shared Function GetNomeFileLayout(frm As Form, controllo As Control, layoutOriginale As Boolean) As String
        Return GetNomeFileLayout(frm, controllo, Nothing, layoutOriginale)
    End Function

    ''' <summary>
    ''' Example: "grdOrdini", "gridView1" and layoutOriginale True give the form folder plus
    ''' "grdOrdini.gridView1-Originale.xml".
    ''' </summary>
    Private Shared Function GetNomeFileLayout(frm As Form, nomeControllo1 As String, nomeControllo2 As String, layoutOriginale As Boolean) As String
        Dim cartella = GetCartellaFileLayout(frm)

        Dim suffisso As String = String.Empty
        If layoutOriginale Then
            suffisso = "-Originale"
        Else
            suffisso = "-Ultimo"
        End If

        Return cartella & nomeControllo1 & "." & nomeControllo2 & suffisso & ".xml"
    End Function

    ''' <summary>
    ''' Depth-first walk of the Controls collection; the list is filled in visit order, and children
    ''' of a found grid are searched as well.
    ''' </summary>
    Private Shared Sub GetGriglie(cnt As Control, ByRef griglie As List(Of GridControl))
        For Each Ctrl As Control In cnt.Controls
            If TypeOf Ctrl Is GridControl Then
                griglie.Add(CType(Ctrl, GridControl))
            End If

            If Ctrl.HasChildren Then GetGriglie(Ctrl, griglie)
        Next
    End Sub

    Private Shared Sub GetPivot(cnt As Control, ByRef pivots As List(Of PivotGridControl))
        For Each Ctrl As Control In cnt.Controls
            If TypeOf Ctrl Is PivotGridControl Then
                pivots.Add(CType(Ctrl, PivotGridControl))
            End If
            If Ctrl.HasChildren Then GetPivot(Ctrl, pivots)
        Next
    End Sub

    Private Shared Sub GetTreeLists(cnt As Control, ByRef treeLists As List(Of TreeList))
        For Each Ctrl As Control In cnt.Controls
            If TypeOf Ctrl Is TreeList Then
                treeLists.Add(CType(Ctrl, TreeList))
            End If
            If Ctrl.HasChildren Then GetTreeLists(Ctrl, treeLists)
        Next
    End Sub

    Private Shared Sub GetChart(cnt As Control, ByRef charts As List(Of ChartControl))
        For Each Ctrl As Control In cnt.Controls
            If TypeOf Ctrl Is ChartControl Then
                charts.Add(CType(Ctrl, ChartControl))
            End If

            If Ctrl.HasChildren Then GetChart(Ctrl, charts)
        Next
    End Sub

    ''' <summary>
    ''' Stores only data settings and column layout; appearance and visual options keep their
    ''' designer values after a restore.
    ''' </summary>
    Private Shared Function GetPivotOptionLayout() As OptionsLayoutGrid

        'PIVOTGRID OPTIONS
        Dim opt As New OptionsLayoutGrid With {
               .StoreAllOptions = False,
               .StoreAppearance = False,
               .StoreDataSettings = True,
               .StoreVisualOptions = False
                    }

        With opt.Columns
            ' Columns present in the form but absent from the file are kept, and columns in the
            ' file but no longer on the form are dropped.
            .AddNewColumns = True
            .RemoveOldColumns = True
            .StoreAllOptions = False
            .StoreAppearance = False
            .StoreLayout = True
        End With

        ' Unlike grids and tree lists, no LayoutVersion is set for pivots.
        Return opt
    End Function

    Private Shared Function GetTreeListOptionLayout() As OptionsLayoutTreeList
        Dim opt As OptionsLayoutTreeList = New OptionsLayoutTreeList()

        If Not Assembly.GetEntryAssembly Is Nothing Then
            opt.LayoutVersion = Assembly.GetEntryAssembly.GetName.Version.ToString
        End If

        ' Keeps tree list columns added since the file was saved and drops columns that no longer
        ' exist.
        opt.AddNewColumns = True
        opt.RemoveOldColumns = True
        opt.StoreAppearance = False

        Return opt
    End Function

    ''' <summary>
    ''' storeAllOptions is True for "-Originale" files and for SalvaLayoutGriglia(frm, griglia), so
    ''' those keep every column and view option, while "-Ultimo" files keep only layout and data
    ''' settings.
    ''' </summary>
    Private Shared Function GetGridOptionLayout(storeAllOptions As Boolean) As OptionsLayoutGrid
        Dim opt As OptionsLayoutGrid = New OptionsLayoutGrid()

        If Not Assembly.GetEntryAssembly Is Nothing Then
            opt.LayoutVersion = Assembly.GetEntryAssembly.GetName.Version.ToString
        End If

        With opt.Columns
            .AddNewColumns = True
            .RemoveOldColumns = True
            .StoreAllOptions = storeAllOptions
            .StoreAppearance = False
            .StoreLayout = True
        End With

        'griglia
        opt.StoreAllOptions = storeAllOptions
        opt.StoreAppearance = False
        ' Data settings are always stored, so the grid's data settings are restored with the
        ' layout.
        opt.StoreDataSettings = True
        opt.StoreVisualOptions = False

        Return opt
    End Function

End Class
End Namespace
