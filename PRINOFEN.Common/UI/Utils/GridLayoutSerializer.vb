' Saves and restores DevExpress grid view layouts in a memory stream. For a GridView, SaveLayout
' writes only the view properties picked by GetFilterProps as XML through this XmlXtraSerializer
' subclass; other views use the built-in layout save. RestoreLayout tags the existing columns,
' runs the built-in restore, and for a GridView then rebuilds unbound columns, group summaries,
' grouping and the active filter from a scratch view loaded from the same stream, before removing
' the tags. Each public method moves the stream to the start before and after it reads or writes,
' so the caller can pass the same stream straight on.
Imports System.ComponentModel
Imports DevExpress.Utils.Serializing
Imports DevExpress.Utils.Serializing.Helpers

Imports DevExpress.XtraGrid


Namespace UI.Utils
Public Class GridLayoutSerializer
    Inherits XmlXtraSerializer

    ''' <summary>
    ''' Marker appended to column Tags while a restore runs. A string Tag keeps its text with the
    ''' marker added after it, and a Tag of any other type is left unmarked.
    ''' </summary>
    Private Const TagOriginale As String = "|Originale|"

    ''' <summary>
    ''' For a GridView, opt is ignored and only the GetFilterProps subset is written, under the root
    ''' name "View". Writing starts at position 0 of the given stream.
    ''' </summary>
    Public Shared Sub SaveLayout(view As DevExpress.XtraGrid.Views.Base.ColumnView, ByRef stream As IO.MemoryStream, opt As DevExpress.Utils.OptionsLayoutGrid)
        If TypeOf view Is DevExpress.XtraGrid.Views.Grid.GridView Then
            Dim ser = New GridLayoutSerializer
            stream.Seek(0, IO.SeekOrigin.Begin)
            ser.Serialize(stream, ser.GetFilterProps(view), "View")
            stream.Seek(0, IO.SeekOrigin.Begin)
        Else
            stream.Seek(0, IO.SeekOrigin.Begin)
            view.SaveLayoutToStream(stream, opt)
            stream.Seek(0, IO.SeekOrigin.Begin)
        End If
    End Sub

    Public Shared Sub RestoreLayout(view As DevExpress.XtraGrid.Views.Base.ColumnView, stream As IO.MemoryStream, opt As DevExpress.Utils.OptionsLayoutGrid)
        stream.Seek(0, IO.SeekOrigin.Begin)
        ' Columns present before the restore get a non-null Tag here, which is what keeps them
        ' from being removed in RestoreProperty, because that step drops bound columns whose Tag
        ' is Nothing.
        MarkOriginalColumn(view)
        view.RestoreLayoutFromStream(stream, opt)
        stream.Seek(0, IO.SeekOrigin.Begin)

        If TypeOf view Is DevExpress.XtraGrid.Views.Grid.GridView Then
            ' Runs after the built-in restore and reads the same stream again from the start.
            RestoreProperty(view, stream)
        End If

        ' Puts the Tags back to their values from before the restore, including for any tag-based
        ' checks in RestoreProperty.
        UnmarkOriginalColumn(view)
    End Sub

    ''' <summary>
    ''' A null Tag gives False. Any other Tag is tested on its ToString text, so a string Tag such
    ''' as "abc|Originale|" gives True.
    ''' </summary>
    Public Shared Function IsColonnaOriginale(col As DevExpress.XtraGrid.Columns.GridColumn) As Boolean
        If col.Tag IsNot Nothing AndAlso col.Tag.ToString().Contains(TagOriginale) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Worked example: Tag Nothing becomes "|Originale|", and "abc" becomes "abc|Originale|". An
    ''' integer Tag stays as it is, so IsColonnaOriginale is False for that column.
    ''' </summary>
    Private Shared Sub MarkOriginalColumn(ByRef view As DevExpress.XtraGrid.Views.Base.ColumnView)
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            If col.Tag Is Nothing Then
                col.Tag = TagOriginale
            Else
                If TypeOf (col.Tag) Is String Then
                    col.Tag = CStr(col.Tag) & TagOriginale
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reverses MarkOriginalColumn: a Tag of "|Originale|" becomes Nothing again and
    ''' "abc|Originale|" becomes "abc".
    ''' </summary>
    Private Shared Sub UnmarkOriginalColumn(ByRef view As DevExpress.XtraGrid.Views.Base.ColumnView)
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            If IsColonnaOriginale(col) Then
                If col.Tag.ToString = TagOriginale Then
                    col.Tag = Nothing
                Else
                    If TypeOf (col.Tag) Is String Then
                        col.Tag = col.Tag.ToString.Replace(TagOriginale, "") ' caso in cui la colonna aveva già il tag valorizzato
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads the stream into a scratch GridView that is a copy of the current columns. It then
    ''' copies its unbound columns, summaries, grouping, filter and visible order back onto the real
    ''' view. The scratch view is disposed at the end, even when a step fails.
    ''' </summary>
    Private Shared Sub RestoreProperty(ByRef view As DevExpress.XtraGrid.Views.Grid.GridView, stream As IO.Stream)
        Dim grid As DevExpress.XtraGrid.Views.Grid.GridView = view
        Dim viewDaUsare As New DevExpress.XtraGrid.Views.Grid.GridView()
        Try

            grid.GridControl.BeginUpdate()
            Try

                ' Every writable property of each column, taken in visible order, is copied into a
                ' new column of the scratch view, so the layout restore below finds columns that
                ' match the grid's own. AbsoluteIndex is left to the collection the copy is added
                ' to.
                For Each su In (From x In CType(grid, DevExpress.XtraGrid.Views.Base.ColumnView).Columns Order By x.VisibleIndex)
                    Dim copiaCol = New DevExpress.XtraGrid.Columns.GridColumn
                    Dim type = GetType(DevExpress.XtraGrid.Columns.GridColumn)
                    For Each propInfo In type.GetProperties()
                        If propInfo.CanWrite Then
                            If propInfo.Name = "AbsoluteIndex" Then Continue For
                            type.GetProperty(propInfo.Name).SetValue(copiaCol, propInfo.GetValue(su, Nothing), Nothing)
                        End If
                    Next propInfo
                    viewDaUsare.Columns.Add(copiaCol)
                Next

                stream.Seek(0, IO.SeekOrigin.Begin)
                ' FullLayout is used so that the scratch view also receives the unbound columns
                ' and summaries held in the stream.
                viewDaUsare.RestoreLayoutFromStream(stream, DevExpress.Utils.OptionsLayoutBase.FullLayout)
                stream.Seek(0, IO.SeekOrigin.Begin)

                ' The loop runs backwards because Remove shifts the later indices. Bound columns
                ' with no Tag were not present before RestoreLayout marked the columns, so they
                ' are dropped.
                For i As Integer = grid.Columns.Count - 1 To 0 Step -1
                    If grid.Columns(i).UnboundType = 0 AndAlso grid.Columns(i).Tag Is Nothing Then
                        grid.Columns.Remove(grid.Columns(i))
                    End If
                Next

                ' Becomes True once at least one unbound column is found, and only then is the
                ' filter string reapplied from the XML.
                Dim isValored As Boolean = False
                ' Offset taken off the VisibleIndex of each newly created column. It starts at 1
                ' and grows by one for every column added.
                Dim visibleIndex As Integer = 1

                Dim newCol As DevExpress.XtraGrid.Columns.GridColumn
                Dim usingExistingCol As Boolean = False
                For Each col In (From x In viewDaUsare.Columns Where x.UnboundType <> 0 AndAlso x.FieldName <> "CheckMarkSelection" Order By x.VisibleIndex)
                    isValored = True
                    newCol = grid.Columns.ColumnByFieldName(col.FieldName) ' metto questa per prendere le colonne che aggiungo cercandole per nome prima prendeva sempre quelle originali
                    ' usingExistingCol is True when no grid column has this field name and a new
                    ' column is created, and False when an existing one is updated.
                    If newCol Is Nothing Then
                        newCol = New DevExpress.XtraGrid.Columns.GridColumn
                        usingExistingCol = True
                    Else
                        usingExistingCol = False
                    End If

                    Dim type = GetType(DevExpress.XtraGrid.Columns.GridColumn)
                    For Each propInfo In type.GetProperties()
                        If propInfo.CanWrite Then
                            If propInfo.Name = "AbsoluteIndex" Then Continue For
                            ' An existing column keeps its current VisibleIndex; only a newly
                            ' created column takes the one from the stream.
                            If (Not usingExistingCol And propInfo.Name = "VisibleIndex") Then Continue For
                            type.GetProperty(propInfo.Name).SetValue(newCol, propInfo.GetValue(col, Nothing), Nothing)
                        End If
                    Next propInfo

                    ' Keeps at most the first summary item, overwrites it with the first active
                    ' item and adds the rest. Example: three active items give one Assign and two
                    ' Add calls.
                    Do While newCol.Summary.Count > 1
                        newCol.Summary.RemoveAt(1)
                    Loop
                    For i As Integer = 0 To col.Summary.ActiveCount - 1
                        If i = 0 Then
                            newCol.SummaryItem.Assign(col.Summary.Item(i))
                        Else
                            newCol.Summary.Add(col.Summary.Item(i).SummaryType, col.Summary.Item(i).FieldName, col.Summary.Item(i).DisplayFormat)
                        End If
                    Next

                    If usingExistingCol Then
                        ' Example: a new column with VisibleIndex 5 and offset 2 (one column
                        ' already added) gets 3. Values of 0 or below are left unchanged.
                        If newCol.VisibleIndex > 0 Then
                            newCol.VisibleIndex = newCol.VisibleIndex - visibleIndex
                        End If

                        ' In a banded grid the new column is not added to grid.Columns, and the
                        ' offset does not grow.
                        If Not TypeOf grid.Columns Is DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumnCollection Then
                            grid.Columns.Add(newCol)
                            visibleIndex = visibleIndex + 1
                        End If
                    End If
                Next

                grid.OptionsView.GroupFooterShowMode = viewDaUsare.OptionsView.GroupFooterShowMode
                ' Group summaries are rebuilt from the scratch view. A summary is skipped when its
                ' field has no column in the grid, or when its footer column name does not resolve
                ' to a grid column.
                grid.GroupSummary.Clear()
                For gsi As Integer = 0 To viewDaUsare.GroupSummary.Count - 1
                    If TypeOf (viewDaUsare.GroupSummary(gsi)) Is DevExpress.XtraGrid.GridGroupSummaryItem Then
                        Dim gs As DevExpress.XtraGrid.GridGroupSummaryItem = viewDaUsare.GroupSummary(gsi)
                        Dim gc As DevExpress.XtraGrid.Columns.GridColumn
                        ' Without a footer column name, the summary needs only a column with its
                        ' field, and it is added with no footer column.
                        If gs.ShowInGroupColumnFooter Is Nothing Or String.IsNullOrWhiteSpace(gs.ShowInGroupColumnFooterName) Then
                            If grid.Columns.ColumnByFieldName(gs.FieldName) Is Nothing Then Continue For
                            gc = Nothing
                        Else
                            gc = grid.Columns.ColumnByName(gs.ShowInGroupColumnFooterName)
                            ' A named footer column must exist. When its field differs from the
                            ' summary's field, a column with the summary's field must exist as
                            ' well.
                            If gc Is Nothing OrElse (gc.FieldName <> gs.FieldName AndAlso grid.Columns.ColumnByFieldName(gs.FieldName) Is Nothing) Then Continue For
                        End If
                        grid.GroupSummary.Add(gs.SummaryType, gs.FieldName, gc, gs.DisplayFormat)
                    End If
                Next


                grid.GridControl.ForceInitialize()

                'GROUPBY
                For Each col In viewDaUsare.GroupedColumns
                    ' Grouping is reapplied only to unbound columns that the grid has under the
                    ' same Name, copying their group index and interval.
                    If col.UnboundType <> 0 AndAlso grid.Columns.ColumnByName(col.Name) IsNot Nothing Then
                        grid.Columns.ColumnByName(col.Name).Group()
                        grid.Columns.ColumnByName(col.Name).GroupIndex = col.GroupIndex
                        grid.Columns.ColumnByName(col.Name).GroupInterval = col.GroupInterval
                    End If
                Next


                ' The active filter string is read straight from the XML and set again now that
                ' the unbound columns exist on the grid.
                If isValored Then
                    stream.Seek(0, IO.SeekOrigin.Begin)

                    Dim doc As New System.Xml.XmlDocument()
                    ' With no resolver, external references in the XML are not loaded.
                    doc.XmlResolver = Nothing
                    doc.Load(stream)
                    Dim properties As System.Xml.XmlNodeList = doc.GetElementsByTagName("property")

                    For Each node As System.Xml.XmlNode In properties
                        ' The property name is matched without regard to case. If several nodes
                        ' match, the last one sets the filter.
                        If node.Attributes("name").Value.ToString.ToUpper = "ActiveFilterString".ToUpper Then
                            grid.ActiveFilterString = node.InnerText
                        End If
                    Next
                End If


            Finally
                ' EndUpdate is in Finally so that the grid is not left in update mode after an
                ' exception.
                grid.GridControl.EndUpdate()
            End Try

            ' Visible order is copied from the scratch view by matching Caption, taking the
            ' columns from last to first. When captions repeat, each one maps to the first grid
            ' column with that caption.
            For xx As Integer = viewDaUsare.Columns.Count - 1 To 0 Step -1
                Dim newCol2 = (From x In grid.Columns Where x.Caption = viewDaUsare.Columns(xx).Caption Select x).FirstOrDefault
                If newCol2 IsNot Nothing Then
                    newCol2.VisibleIndex = viewDaUsare.Columns(xx).VisibleIndex
                End If
            Next
        Finally
            viewDaUsare.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Builds the collection that SaveLayout writes, using a fixed list of view property
    ''' descriptors plus Bands when the view has that property. Each descriptor goes through
    ''' non-public SerializeHelper methods between OnStartSerializing and OnEndSerializing.
    ''' </summary>
    Protected Function GetFilterProps(ByVal view As DevExpress.XtraGrid.Views.Base.ColumnView) As XtraPropertyInfoCollection
        Dim propCollection As XtraPropertyInfoCollection = New XtraPropertyInfoCollection()
        Dim properties As ArrayList = New ArrayList()
        Dim descriptorCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(view)
        properties.Add(descriptorCollection.Find("Columns", False))
        properties.Add(descriptorCollection.Find("GroupSummary", False))
        properties.Add(descriptorCollection.Find("GroupSummarySortInfoState", False))
        properties.Add(descriptorCollection.Find("GroupSummarySortInfo", False))
        properties.Add(descriptorCollection.Find("GroupFooterShowMode", False))
        properties.Add(descriptorCollection.Find("ActiveFilter", False))
        properties.Add(descriptorCollection.Find("ActiveFilterString", False))
        properties.Add(descriptorCollection.Find("ActiveFilterCriteria", False))
        properties.Add(descriptorCollection.Find("ActiveFilterEnabled", False))
        properties.Add(descriptorCollection.Find("FilterPanelText", False))
        properties.Add(descriptorCollection.Find("RowFilter", False))
        properties.Add(descriptorCollection.Find("SortedColumns", False))
        properties.Add(descriptorCollection.Find("GroupedColumns", False))
        properties.Add(descriptorCollection.Find("SortInfo", False))
        properties.Add(descriptorCollection.Find("GroupCount", False))
        properties.Add(descriptorCollection.Find("VisibleColumns", False))
        properties.Add(descriptorCollection.Find("OptionsView", False))

        If (Not descriptorCollection.Find("Bands", False) Is Nothing) Then
            properties.Add(descriptorCollection.Find("Bands", False))
        End If

        ' Both methods are looked up by name among the non-public instance members of
        ' SerializeHelper.
        Dim addPropertyMi As Reflection.MethodInfo = GetType(SerializeHelper).GetMethod("SerializeProperty", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim getPropertyMi As Reflection.MethodInfo = GetType(SerializeHelper).GetMethod("GetXtraSerializableProperty", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim helper As SerializeHelper = New SerializeHelper(view)
        CType(view, IXtraSerializable).OnStartSerializing()

        For Each desc As PropertyDescriptor In properties
            ' The serializable attribute info is fetched for each descriptor and paired with it.
            ' The pair is then written into propCollection with no serialization flags.
            Dim prop As XtraSerializableProperty = TryCast(getPropertyMi.Invoke(helper, New Object() {view, desc}), XtraSerializableProperty)
            Dim sdp As SerializablePropertyDescriptorPair = New SerializablePropertyDescriptorPair(desc, prop)
            addPropertyMi.Invoke(helper, New Object() {propCollection, view, sdp,
                                                       XtraSerializationFlags.None, Nothing})
        Next

        CType(view, IXtraSerializable).OnEndSerializing()
        Return propCollection
    End Function
End Class

End Namespace
