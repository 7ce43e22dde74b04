' Translates the visible strings of a WinForms form, built mostly from DevExpress controls, by
' passing each string through an IDizionario for one culture. Localizza is the entry point. It
' translates the form caption and then walks the control tree depth-first. It then uses reflection
' to read the form's own fields, which reaches bar managers, dock managers and popup menus that
' are not in Controls. Shared helpers handle super tooltips, grid column views with their bands
' and detail views, accordion elements and bar item links, several of them recursively. Two shared
' properties turn on logging of the keys the dictionary reports as missing, and they affect every
' call.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraVerticalGrid.Rows
Imports DevExpress.XtraWaitForm
Imports DevExpress.XtraWizard
Imports PRINOFEN.Common.Core.Localization
Imports System.IO
Namespace UI.Utils
Partial Public Class FormLocalizationHelper
#Region "Static fields"
    ''' <summary>
    ''' When True, each Localizza call collects the keys that the dictionary raises through
    ''' ChiaveNonTrovata and writes them to a text file. The property is shared, so the setting
    ''' applies to every form localized afterwards.
    ''' </summary>
    Public Shared Property LoggaVociNonADizionario As Boolean
    ''' <summary>
    ''' Folder for the missing-key files. If it is null or whitespace when a file is about to be
    ''' written, Localizza assigns the temp path to it, and that value stays in place for later
    ''' calls. The folder is created when it does not exist.
    ''' </summary>
    Public Shared Property PercorsoLogVociNonADizionario As String
#End Region

    ''' <summary>
    ''' Steps run in a fixed order: form caption, then the control tree, then the components found
    ''' through reflection. Keys missing from the dictionary are gathered during those steps and
    ''' written out only at the end.
    ''' </summary>
    Public Shared Sub Localizza(f As Form, dizionario As IDizionario, culture As String)
        Dim vociChiaviNonTrovate As IList(Of String) = Nothing
        If LoggaVociNonADizionario Then
            vociChiaviNonTrovate = New List(Of String)
            ' The lambda captures this call's own list, so keys reported while the steps below run
            ' are added to it.
            AddHandler dizionario.ChiaveNonTrovata, Sub(v) vociChiaviNonTrovate.Add(v)
        End If

        ' For a culture the dictionary does not handle, nothing on the form is changed, but the
        ' logging block below still runs.
        If dizionario.IsCultureGestita(culture) Then
            f.Text = dizionario.GetTraduzione(f.Text, culture)
            LocalizzaControlli(f, dizionario, culture)
            LocalizzaComponenti(f, dizionario, culture)
        End If

        ' Eventuale log di stringhe non a dizionario
        If LoggaVociNonADizionario Then
            ' No file is written when no key was reported, so a file left by an earlier run for
            ' the same form stays as it is.
            If vociChiaviNonTrovate.Any Then
                If String.IsNullOrWhiteSpace(PercorsoLogVociNonADizionario) Then PercorsoLogVociNonADizionario = System.IO.Path.GetTempPath
                If Not Directory.Exists(PercorsoLogVociNonADizionario) Then Directory.CreateDirectory(PercorsoLogVociNonADizionario)
                ' The file is named after f.Name, so two forms with the same Name write to the
                ' same path.
                Dim pathFileLog As String = System.IO.Path.Combine(PercorsoLogVociNonADizionario, f.Name & ".txt")

                Dim oLogTxt As String = String.Empty
                For Each voceChiaveNonTrovata In vociChiaviNonTrovate
                    ' Each key becomes one line of VB source that adds an entry with an empty
                    ' English value, ready to paste into the dictionary. For example, the key
                    ' Salva produces _Dic.Add("Salva", New DizionarioVoce() With {.ValoreInglese =
                    ' ""}). The text begins with a newline because the line break is placed before
                    ' each entry.
                    oLogTxt = oLogTxt & vbNewLine & "_Dic.Add(""" & voceChiaveNonTrovata & """, New DizionarioVoce() With {.ValoreInglese = """"})"
                Next

                ' WriteAllText replaces the whole file, so the file holds only the keys from this
                ' call.
                File.WriteAllText(pathFileLog, oLogTxt)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Components such as BarManager are not children in Controls, so they are found through the
    ''' fields declared by the form's own runtime type. Only non-public instance fields are read,
    ''' and fields inherited from base forms are not included.
    ''' </summary>
    Private Shared Sub LocalizzaComponenti(f As Form, dizionario As IDizionario, culture As String)
        Dim fields = f.GetType().GetFields(Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        For Each fieldInfo In fields

            ' A field qualifies when its type's direct base class is Component, or when its type
            ' is exactly BarManager or PopupMenu. A type that derives from Component through
            ' another class qualifies only through one of the two exact-type tests.
            If fieldInfo.FieldType.BaseType Is GetType(System.ComponentModel.Component) OrElse fieldInfo.FieldType Is GetType(DevExpress.XtraBars.BarManager) OrElse fieldInfo.FieldType Is GetType(DevExpress.XtraBars.PopupMenu) Then
                ' An unset field yields Nothing. TypeOf is False for Nothing, so no case below
                ' matches it.
                Dim component = fieldInfo.GetValue(f)

                Select Case True
                    Case TypeOf component Is Docking.DockManager
                        Dim dm = CType(component, Docking.DockManager)
                        ' Through a dock manager, the bar captions of its BarManager are
                        ' translated. Only links that are BarSubItemLink are passed on, so plain
                        ' button links on those bars are not translated here.
                        If Not dm.MenuManager Is Nothing AndAlso TypeOf (dm.MenuManager) Is BarManager Then
                            For Each currentBar As Bar In CType(dm.MenuManager, BarManager).Bars
                                currentBar.Text = dizionario.GetTraduzione(currentBar.Text, culture)
                                For Each itemLink As BarItemLink In currentBar.ItemLinks
                                    If TypeOf (itemLink) Is BarSubItemLink Then
                                        LocalizzaBarItemLink(itemLink, dizionario, culture)
                                    End If
                                Next
                            Next
                        End If
                    Case TypeOf component Is BarManager
                        Dim bm = CType(component, BarManager)
                        ' ForceInitialize completes the manager's initialization before Bars and
                        ' ItemLinks are enumerated.
                        bm.ForceInitialize()
                        For Each currentBar As Bar In bm.Bars
                            currentBar.Text = dizionario.GetTraduzione(currentBar.Text, culture)

                            For Each itemLink As BarItemLink In currentBar.ItemLinks
                                ' Unlike the dock-manager case, every link on the bar is
                                ' translated, including sub-menus recursively.
                                LocalizzaBarItemLink(itemLink, dizionario, culture)
                            Next
                        Next
                    Case TypeOf component Is PopupMenu
                        Dim pm = CType(component, PopupMenu)
                        For Each link As BarItemLink In pm.ItemLinks
                            LocalizzaBarItemLink(link, dizionario, culture)
                        Next
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Visits each child of the container: plain Text, then a Tag key, accessible description and
    ''' tooltips, then extra properties chosen by control type, and finally the control's own
    ''' children through recursion.
    ''' </summary>
    Private Shared Sub LocalizzaControlli(container As Control, dizionario As IDizionario, culture As String)
        For Each control As Control In container.Controls
            ' Empty or whitespace texts are not looked up. TextBoxMaskBox, the inner text box of
            ' DevExpress editors, is excluded so that the editor's content is left as it is.
            If Not String.IsNullOrWhiteSpace(control.Text) AndAlso Not TypeOf (control) Is TextBoxMaskBox Then
                control.Text = dizionario.GetTraduzione(control.Text, culture)
            End If

            ' Control Tag
            If Not control.Tag Is Nothing AndAlso TypeOf (control.Tag) Is String Then
                Dim tag As String = CType(control.Tag, String)
                ' A tag wrapped in # is used as a key, and it overrides the Text translated just
                ' above. The whole tag, hashes included, is sent: a tag of #btnSave# is looked up
                ' as "#btnSave#".
                If tag.StartsWith("#") AndAlso tag.EndsWith("#") Then
                    control.Text = dizionario.GetTraduzione(tag, culture)
                End If
            End If

            ' Accessible Description
            control.AccessibleDescription = dizionario.GetTraduzione(control.AccessibleDescription, culture)

            ' SuperToolTip
            If TypeOf (control) Is BaseControl Then
                Dim bc = CType(control, BaseControl)
                ' Unlike Text above, these strings are sent even when empty. What comes back for
                ' an empty string depends on the dictionary.
                bc.ToolTip = dizionario.GetTraduzione(bc.ToolTip, culture)
                bc.ToolTipTitle = dizionario.GetTraduzione(bc.ToolTipTitle, culture)

                If Not bc.SuperTip Is Nothing Then
                    For Each item As ToolTipItem In bc.SuperTip.Items
                        item.Text = dizionario.GetTraduzione(item.Text, culture)
                    Next
                End If
            End If

            ' With Select Case True, only the first matching case runs, so the order of cases
            ' matters. A lookup editor, which is also a TextEdit, matches its own case first and
            ' never reaches the NullValuePrompt case further down.
            Select Case True
                Case TypeOf (control) Is ProgressPanel
                    Dim pp = CType(control, ProgressPanel)
                    pp.Caption = dizionario.GetTraduzione(pp.Caption, culture)
                    pp.Description = dizionario.GetTraduzione(pp.Description, culture)
                    pp.Text = dizionario.GetTraduzione(pp.Text, culture)
                    pp.ToolTip = dizionario.GetTraduzione(pp.ToolTip, culture)
                    pp.ToolTipTitle = dizionario.GetTraduzione(pp.ToolTipTitle, culture)
                    LocalizzaSuperToolTip(pp.SuperTip, dizionario, culture)
                    ' Traduco Columns
                Case TypeOf (control) Is DevExpress.XtraGrid.GridControl
                    Dim grid = CType(control, DevExpress.XtraGrid.GridControl)
                    ' Every view in the grid's collection that is a ColumnView is handled, and
                    ' LocalizzaColumnView also reaches bands and the detail view.
                    For Each gc As DevExpress.XtraGrid.Views.Base.BaseView In grid.ViewCollection
                        If TypeOf (gc) Is DevExpress.XtraGrid.Views.Base.ColumnView Then
                            LocalizzaColumnView(gc, dizionario, culture)
                        End If
                    Next

                    ' Traduco le ToolTip delle custom Buttons
                    grid.BeginUpdate()
                    ' BeginUpdate is paired with EndUpdate in Finally, so the grid's update lock
                    ' is released even if a lookup throws. The same pattern is used for pivot
                    ' grids, vertical grids, tree lists and column views.
                    Try
                        ' This is a format string, so a translation has to keep its placeholders
                        ' or the navigator text will be formatted wrongly.
                        grid.EmbeddedNavigator.TextStringFormat = dizionario.GetTraduzione(grid.EmbeddedNavigator.TextStringFormat, culture)
                        For Each nb As NavigatorCustomButton In grid.EmbeddedNavigator.Buttons.CustomButtons
                            nb.Hint = dizionario.GetTraduzione(nb.Hint, culture)
                        Next
                    Finally
                        grid.EndUpdate()
                    End Try
                Case TypeOf (control) Is DevExpress.XtraPivotGrid.PivotGridControl
                    Dim pivot = CType(control, DevExpress.XtraPivotGrid.PivotGridControl)
                    pivot.BeginUpdate()
                    Try
                        For Each field As DevExpress.XtraPivotGrid.PivotGridField In pivot.Fields
                            field.Caption = dizionario.GetTraduzione(field.Caption, culture)

                            ' Locallizzo le ToolTips
                            If Not field.ToolTips Is Nothing Then
                                ' Header and value tooltips are translated only when the field has
                                ' a ToolTips object.
                                field.ToolTips.HeaderText = dizionario.GetTraduzione(field.ToolTips.HeaderText, culture)
                                field.ToolTips.ValueText = dizionario.GetTraduzione(field.ToolTips.ValueText, culture)
                            End If
                        Next

                    Finally
                        pivot.EndUpdate()
                    End Try
                ' Le Button di una LookupEdit
                Case TypeOf (control) Is LookUpEditBase
                    Dim lookUp = CType(control, LookUpEditBase)
                    ' The buttons of every lookup kind are handled first. The nested Select below
                    ' then adds the parts that belong to each concrete kind.
                    For Each button As Controls.EditorButton In lookUp.Properties.Buttons
                        button.Caption = dizionario.GetTraduzione(button.Caption, culture)
                        button.ToolTip = dizionario.GetTraduzione(button.ToolTip, culture)
                        LocalizzaSuperToolTip(button.SuperTip, dizionario, culture)
                    Next
                    Select Case True
                        Case TypeOf (control) Is GridLookUpEditBase
                            Dim gridLookUp = CType(control, GridLookUpEditBase)

                            gridLookUp.AccessibleDescription = dizionario.GetTraduzione(gridLookUp.AccessibleDescription, culture)

                            ' The popup view goes through the same column-view routine as a grid,
                            ' so its bands, columns and detail view are covered.
                            LocalizzaColumnView(gridLookUp.Properties.View, dizionario, culture)
                        Case TypeOf (control) Is LookUpEdit
                            Dim lookUpControl = CType(control, LookUpEdit)
                            For Each colInfo As Controls.LookUpColumnInfo In lookUpControl.Properties.Columns
                                colInfo.Caption = dizionario.GetTraduzione(colInfo.Caption, culture)
                            Next
                    End Select
                Case TypeOf (control) Is DevExpress.XtraNavBar.NavBarControl
                    Dim nbc = CType(control, DevExpress.XtraNavBar.NavBarControl)

                    ' Groups
                    For Each group As NavBarGroup In nbc.Groups
                        group.Caption = dizionario.GetTraduzione(group.Caption, culture)

                        ' Links whose Item is Nothing are skipped. For the others, the caption of
                        ' the shared item itself is changed.
                        For Each itemLink As NavBarItemLink In group.ItemLinks
                            If (Not itemLink.Item Is Nothing) Then
                                itemLink.Item.Caption = dizionario.GetTraduzione(itemLink.Item.Caption, culture)

                                LocalizzaSuperToolTip(itemLink.Item.SuperTip, dizionario, culture)
                            End If

                        Next
                    Next

                    ' Groupless Items
                    For Each item As NavBarItem In nbc.Items
                        ' Items in the control's Items collection are translated here as well,
                        ' including those with no group.
                        item.Caption = dizionario.GetTraduzione(item.Caption, culture)

                        LocalizzaSuperToolTip(item.SuperTip, dizionario, culture)
                    Next
                Case TypeOf (control) Is DevExpress.XtraEditors.RadioGroup
                    Dim rg = CType(control, DevExpress.XtraEditors.RadioGroup)

                    For Each item As Controls.RadioGroupItem In rg.Properties.Items
                        item.Description = dizionario.GetTraduzione(item.Description, culture)
                    Next
                Case TypeOf (control) Is DevExpress.XtraBars.Ribbon.RibbonControl
                    Dim rc = CType(control, DevExpress.XtraBars.Ribbon.RibbonControl)
                    For Each page As DevExpress.XtraBars.Ribbon.RibbonPage In rc.Pages
                        page.Text = dizionario.GetTraduzione(page.Text, culture)

                        For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
                            group.Text = dizionario.GetTraduzione(group.Text, culture)
                        Next
                    Next

                    ' Items are checked with independent Ifs rather than a Select, so an object
                    ' that passes more than one test is translated once for each test it passes.
                    For Each item As Object In rc.Items
                        If TypeOf (item) Is BarItemLink Then
                            LocalizzaBarItemLink(CType(item, BarItemLink), dizionario, culture)
                        End If
                        If TypeOf (item) Is BarButtonItem Then
                            Dim item_ = CType(item, BarButtonItem)
                            item_.Caption = dizionario.GetTraduzione(item_.Caption, culture)
                        End If
                        If TypeOf (item) Is BarCheckItem Then
                            Dim item_ = CType(item, BarCheckItem)
                            item_.Caption = dizionario.GetTraduzione(item_.Caption, culture)
                        End If
                        If TypeOf (item) Is BarSubItem Then
                            Dim item_ = CType(item, BarSubItem)
                            item_.Caption = dizionario.GetTraduzione(item_.Caption, culture)
                        End If
                    Next

                ' The On and Off labels live in Properties rather than in Text.
                Case TypeOf (control) Is DevExpress.XtraEditors.ToggleSwitch
                    Dim ts = CType(control, DevExpress.XtraEditors.ToggleSwitch)
                    ts.Properties.OnText = dizionario.GetTraduzione(ts.Properties.OnText, culture)
                    ts.Properties.OffText = dizionario.GetTraduzione(ts.Properties.OffText, culture)
                Case TypeOf (control) Is WizardControl
                    Dim wc = CType(control, WizardControl)
                    ' These are the wizard's own navigation button captions, not page content.
                    wc.CancelText = dizionario.GetTraduzione(wc.CancelText, culture)
                    wc.FinishText = dizionario.GetTraduzione(wc.FinishText, culture)
                    wc.HelpText = dizionario.GetTraduzione(wc.HelpText, culture)
                    wc.NextText = dizionario.GetTraduzione(wc.NextText, culture)
                    wc.PreviousText = dizionario.GetTraduzione(wc.PreviousText, culture)

                    ' Pages are also child controls of the wizard, so the recursive call at the
                    ' end of the loop visits their Text and their children too.
                    For Each page As Object In wc.Pages
                        Select Case True
                            ' Welcome-style pages are tested before WizardPage, so a page that
                            ' matches here does not have its DescriptionText translated.
                            Case TypeOf page Is BaseWelcomeWizardPage
                                Dim pt = CType(page, BaseWelcomeWizardPage)
                                pt.ProceedText = dizionario.GetTraduzione(pt.ProceedText, culture)

                                Select Case True
                                    Case TypeOf (pt) Is DevExpress.XtraWizard.WelcomeWizardPage
                                        Dim wp = CType(pt, DevExpress.XtraWizard.WelcomeWizardPage)
                                        wp.IntroductionText = dizionario.GetTraduzione(wp.IntroductionText, culture)
                                    Case TypeOf (pt) Is DevExpress.XtraWizard.CompletionWizardPage
                                        Dim cwp = CType(pt, DevExpress.XtraWizard.CompletionWizardPage)
                                        cwp.FinishText = dizionario.GetTraduzione(cwp.FinishText, culture)
                                End Select
                            Case TypeOf page Is WizardPage
                                Dim pt = CType(page, WizardPage)
                                pt.DescriptionText = dizionario.GetTraduzione(pt.DescriptionText, culture)
                        End Select
                    Next

                Case TypeOf (control) Is DevExpress.XtraEditors.TextEdit
                    ' NullValuePrompt
                    Dim te = CType(control, DevExpress.XtraEditors.TextEdit)
                    ' Only the prompt is translated here. The editor's value text is left alone by
                    ' the TextBoxMaskBox check above.
                    te.Properties.NullValuePrompt = dizionario.GetTraduzione(te.Properties.NullValuePrompt, culture)

                Case TypeOf (control) Is DevExpress.XtraVerticalGrid.VGridControl
                    ' Non tengo conto delle RepositoryItems
                    Dim vg = CType(control, DevExpress.XtraVerticalGrid.VGridControl)
                    vg.BeginUpdate()
                    Try

                        For Each row As BaseRow In vg.Rows
                            Dim rp As RowProperties = row.Properties

                            rp.Caption = dizionario.GetTraduzione(rp.Caption, culture)
                            rp.ToolTip = dizionario.GetTraduzione(rp.ToolTip, culture)

                            If TypeOf (row) Is MultiEditorRow Then
                                ' A multi-editor row holds several cells, each with its own
                                ' caption and tooltip, in addition to the row's own properties
                                ' handled above.
                                For Each rp_ As MultiEditorRowProperties In CType(row, MultiEditorRow).PropertiesCollection
                                    rp_.Caption = dizionario.GetTraduzione(rp_.Caption, culture)
                                    rp_.ToolTip = dizionario.GetTraduzione(rp_.ToolTip, culture)
                                Next
                            End If
                        Next
                    Finally
                        vg.EndUpdate()
                    End Try
                Case TypeOf (control) Is DevExpress.XtraBars.Navigation.AccordionControl
                    ' Accordion elements form a tree, so they are handled by a recursive helper.
                    LocalizzaAccordionControl(CType(control, DevExpress.XtraBars.Navigation.AccordionControl), dizionario, culture)
                Case TypeOf (control) Is DevExpress.XtraTreeList.TreeList
                    Dim tl = CType(control, DevExpress.XtraTreeList.TreeList)
                    tl.BeginUpdate()
                    Try
                        ' Each column has four separate strings: caption, customization caption,
                        ' edit-form caption and tooltip. These mirror what the grid columns get.
                        For Each colonna As DevExpress.XtraTreeList.Columns.TreeListColumn In tl.Columns
                            colonna.Caption = dizionario.GetTraduzione(colonna.Caption, culture)
                            colonna.CustomizationCaption = dizionario.GetTraduzione(colonna.CustomizationCaption, culture)
                            colonna.OptionsEditForm.Caption = dizionario.GetTraduzione(colonna.OptionsEditForm.Caption, culture)
                            colonna.ToolTip = dizionario.GetTraduzione(colonna.ToolTip, culture)
                        Next
                    Finally
                        tl.EndUpdate()
                    End Try

            End Select

            ' Children are processed after their parent's type-specific work, which makes the walk
            ' depth-first and pre-order.
            If control.HasChildren Then LocalizzaControlli(control, dizionario, culture)
        Next

    End Sub

    ''' <summary>
    ''' Accepts Nothing and does nothing with it. Only items that are ToolTipItem, or derive from
    ''' it, are translated, and any other item in the collection is passed over.
    ''' </summary>
    Private Shared Sub LocalizzaSuperToolTip(o As DevExpress.Utils.SuperToolTip, dizionario As IDizionario, culture As String)
        If Not o Is Nothing Then
            For Each item As Object In o.Items
                If TypeOf (item) Is DevExpress.Utils.ToolTipItem Then
                    Dim ti = CType(item, DevExpress.Utils.ToolTipItem)
                    ti.Text = dizionario.GetTraduzione(ti.Text, culture)
                End If
            Next
        End If
    End Sub

#Region "ColumnView"
    ''' <summary>
    ''' Translates a band and then its children in pre-order, which reaches nested bands at any
    ''' depth.
    ''' </summary>
    Private Shared Sub LocalizzaBand(band As GridBand, dizionario As IDizionario, culture As String)
        band.Caption = dizionario.GetTraduzione(band.Caption, culture)
        band.CustomizationCaption = dizionario.GetTraduzione(band.CustomizationCaption, culture)
        band.ToolTip = dizionario.GetTraduzione(band.ToolTip, culture)

        For Each child As GridBand In band.Children
            LocalizzaBand(child, dizionario, culture)
        Next
    End Sub
    ''' <summary>
    ''' Takes Object but casts to ColumnView immediately, so it expects a ColumnView. The callers
    ''' here pass only views that pass that test, a lookup's popup view, or a detail view.
    ''' </summary>
    Private Shared Sub LocalizzaColumnView(gv As Object, dizionario As IDizionario, culture As String)
        Dim cv As DevExpress.XtraGrid.Views.Base.ColumnView = CType(gv, DevExpress.XtraGrid.Views.Base.ColumnView)
        cv.BeginUpdate()
        Try

            ' Bands are handled before the view caption and columns, all inside the same update
            ' lock.
            If TypeOf gv Is BandedGridView Then
                Dim bgv = CType(gv, BandedGridView)
                For Each band As GridBand In bgv.Bands
                    LocalizzaBand(band, dizionario, culture)
                Next
            End If

            cv.ViewCaption = dizionario.GetTraduzione(cv.ViewCaption, culture)

            For Each col As DevExpress.XtraGrid.Columns.GridColumn In cv.Columns
                col.Caption = dizionario.GetTraduzione(col.Caption, culture)
                col.CustomizationCaption = dizionario.GetTraduzione(col.CustomizationCaption, culture)
                col.OptionsEditForm.Caption = dizionario.GetTraduzione(col.OptionsEditForm.Caption, culture)
                col.ToolTip = dizionario.GetTraduzione(col.ToolTip, culture)
            Next

            If TypeOf (cv) Is DevExpress.XtraGrid.Views.Grid.GridView Then
                ' When GetDetailView returns a view for these arguments, that view is localized
                ' the same way. Each nesting level recurses once more.
                Dim detailView = CType(cv, DevExpress.XtraGrid.Views.Grid.GridView).GetDetailView(-1, 0)
                If Not detailView Is Nothing Then LocalizzaColumnView(detailView, dizionario, culture)
            End If
        Finally
            ' Releases the update lock taken at the start even if a lookup threw.
            cv.EndUpdate()
        End Try
    End Sub
#End Region
#Region "AccordionControl"
    ''' <summary>
    ''' Starts the recursive walk at the control's top-level elements.
    ''' </summary>
    Private Shared Sub LocalizzaAccordionControl(c As DevExpress.XtraBars.Navigation.AccordionControl, dizionario As IDizionario, culture As String)
        LocalizzaAccordionControlElements(c.Elements, dizionario, culture)
    End Sub
    ''' <summary>
    ''' Depth-first: each element's Text is translated before its child elements. The Any check
    ''' skips the recursive call for leaf elements.
    ''' </summary>
    Private Shared Sub LocalizzaAccordionControlElements(elements As DevExpress.XtraBars.Navigation.AccordionControlElementCollection, dizionario As IDizionario, culture As String)
        For Each element As AccordionControlElement In elements
            element.Text = dizionario.GetTraduzione(element.Text, culture)

            If element.Elements.Any Then LocalizzaAccordionControlElements(element.Elements, dizionario, culture)
        Next
    End Sub
#End Region

#Region "BarItemLink"
    ''' <summary>
    ''' Translates the linked item's caption and tooltip; a sub-menu's own links are translated in turn.
    ''' </summary>
    Private Shared Sub LocalizzaBarItemLink(link As BarItemLink, dizionario As IDizionario, culture As String)
        ' The caption belongs to the BarItem, not the link. An item reached through several links
        ' is therefore looked up again each time, using its already-translated caption as the key.
        link.Item.Caption = dizionario.GetTraduzione(link.Item.Caption, culture)
        LocalizzaSuperToolTip(link.Item.SuperTip, dizionario, culture)
        If TypeOf link.Item Is BarSubItem Then
            For Each subLink As BarItemLink In CType(link.Item, BarSubItem).ItemLinks
                LocalizzaBarItemLink(subLink, dizionario, culture)
            Next
        End If
    End Sub
#End Region

End Class
End Namespace
