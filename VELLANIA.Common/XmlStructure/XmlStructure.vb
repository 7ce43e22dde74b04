' Classes that XmlSerializer maps to and from the XML of a matrix item. Matrix is the document
' element, with scalar layout and state settings, a ColumnsInfo array of ColumnInfo elements and a
' Rows array of Row elements. Each MatrixRow holds a Visible flag and a Columns list of Column
' elements, each a MatrixRowColumn that pairs an ID with a text value. MatrixColumnInfoDataBind
' holds an alias, a bound flag and a table name, and MatrixColumnInfoValidValue a description with
' a value. Every property just reads or writes its backing field, so the serializer attributes
' alone shape the XML; GetColIndexByUniqueID is the only member with logic.
Imports System.Xml.Serialization

Namespace XmlStructure
#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' XmlRoot makes Matrix a document element with no namespace, AnonymousType keeps the type name
    ''' out of the XML, and DebuggerStepThrough makes the debugger step over these accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class Matrix

        ''' <summary>
        ''' Backing fields for the public properties; the scalar properties carry no XML attributes,
        ''' so each is read from and written to a child element named after its property.
        ''' </summary>
        Private affectsFormModeField As Boolean

        ''' <summary>
        ''' Numeric settings are Long, so their element text must parse as an integer or
        ''' deserialization fails with InvalidOperationException; an absent element leaves 0.
        ''' </summary>
        Private backColorField As Long

        Private descriptionField As String

        Private displayDescField As Boolean

        ''' <summary>
        ''' Boolean elements accept the XML Schema forms true, false, 1 and 0; an absent element
        ''' leaves False.
        ''' </summary>
        Private enabledField As Boolean

        Private fontSizeField As Long

        Private foreColorField As Long

        Private fromPaneField As Long

        Private heightField As Long

        Private layoutField As Long

        Private leftField As Long

        ''' <summary>
        ''' String settings such as LinkTo and UniqueID stay Nothing when their element is absent.
        ''' </summary>
        Private linkToField As String

        Private rightJustifiedField As Boolean

        Private textStyleField As Long

        Private topField As Long

        Private toPaneField As Long

        Private typeField As Long

        Private uniqueIDField As String

        Private visibleField As Boolean

        Private widthField As Long

        ''' <summary>
        ''' Stays Nothing until deserialization finds a ColumnsInfo element or code assigns it;
        ''' GetColIndexByUniqueID needs it set.
        ''' </summary>
        Private columnsInfoField() As MatrixColumnInfo

        ''' <summary>
        ''' Likewise Nothing when the XML has no Rows element.
        ''' </summary>
        Private rowsField() As MatrixRow

        Public Property AffectsFormMode() As Boolean
            Get
                Return Me.affectsFormModeField
            End Get
            Set(value As Boolean)
                Me.affectsFormModeField = value
            End Set
        End Property

        Public Property BackColor() As Long
            Get
                Return Me.backColorField
            End Get
            Set(value As Long)
                Me.backColorField = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(value As String)
                Me.descriptionField = value
            End Set
        End Property

        Public Property DisplayDesc() As Boolean
            Get
                Return Me.displayDescField
            End Get
            Set(value As Boolean)
                Me.displayDescField = value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return Me.enabledField
            End Get
            Set(value As Boolean)
                Me.enabledField = value
            End Set
        End Property

        Public Property FontSize() As Long
            Get
                Return Me.fontSizeField
            End Get
            Set(value As Long)
                Me.fontSizeField = value
            End Set
        End Property

        Public Property ForeColor() As Long
            Get
                Return Me.foreColorField
            End Get
            Set(value As Long)
                Me.foreColorField = value
            End Set
        End Property

        Public Property FromPane() As Long
            Get
                Return Me.fromPaneField
            End Get
            Set(value As Long)
                Me.fromPaneField = value
            End Set
        End Property

        Public Property Height() As Long
            Get
                Return Me.heightField
            End Get
            Set(value As Long)
                Me.heightField = value
            End Set
        End Property

        Public Property Layout() As Long
            Get
                Return Me.layoutField
            End Get
            Set(value As Long)
                Me.layoutField = value
            End Set
        End Property

        Public Property Left() As Long
            Get
                Return Me.leftField
            End Get
            Set(value As Long)
                Me.leftField = value
            End Set
        End Property

        Public Property LinkTo() As String
            Get
                Return Me.linkToField
            End Get
            Set(value As String)
                Me.linkToField = value
            End Set
        End Property

        Public Property RightJustified() As Boolean
            Get
                Return Me.rightJustifiedField
            End Get
            Set(value As Boolean)
                Me.rightJustifiedField = value
            End Set
        End Property

        Public Property TextStyle() As Long
            Get
                Return Me.textStyleField
            End Get
            Set(value As Long)
                Me.textStyleField = value
            End Set
        End Property

        Public Property Top() As Long
            Get
                Return Me.topField
            End Get
            Set(value As Long)
                Me.topField = value
            End Set
        End Property

        Public Property ToPane() As Long
            Get
                Return Me.toPaneField
            End Get
            Set(value As Long)
                Me.toPaneField = value
            End Set
        End Property

        ''' <summary>
        ''' Inside this class the unqualified name Type refers to this property, so code added here
        ''' that needs System.Type must qualify it.
        ''' </summary>
        Public Property Type() As Long
            Get
                Return Me.typeField
            End Get
            Set(value As Long)
                Me.typeField = value
            End Set
        End Property

        Public Property UniqueID() As String
            Get
                Return Me.uniqueIDField
            End Get
            Set(value As String)
                Me.uniqueIDField = value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return Me.visibleField
            End Get
            Set(value As Boolean)
                Me.visibleField = value
            End Set
        End Property

        Public Property Width() As Long
            Get
                Return Me.widthField
            End Get
            Set(value As Long)
                Me.widthField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as a ColumnsInfo element wrapping one ColumnInfo element per entry; with
        ''' IsNullable False, Nothing entries are left out instead of written as nil elements.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("ColumnInfo", IsNullable:=False)> _
        Public Property ColumnsInfo() As MatrixColumnInfo()
            Get
                Return Me.columnsInfoField
            End Get
            Set(value As MatrixColumnInfo())
                Me.columnsInfoField = value
            End Set
        End Property

        ''' <summary>
        ''' Same wrapping for rows: a Rows element with one Row element per entry, Nothing entries
        ''' left out.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Row", IsNullable:=False)> _
        Public Property Rows() As MatrixRow()
            Get
                Return Me.rowsField
            End Get
            Set(value As MatrixRow())
                Me.rowsField = value
            End Set
        End Property

        ''' <summary>
        ''' Linear search for the index of the first column whose UniqueID equals colUID, or -1 when
        ''' none does; the index follows the order of the ColumnInfo elements in the XML.
        ''' ColumnsInfo must not be Nothing, since Array.FindIndex throws ArgumentNullException on a
        ''' null array.
        ''' </summary>
        Public Function GetColIndexByUniqueID(ByVal colUID As String) As Integer
            Return Array.FindIndex(Of MatrixColumnInfo)(Me.ColumnsInfo, Function(c) c.UniqueID = colUID)
        End Function


    End Class

    ''' <summary>
    ''' Has no XmlRoot attribute, so it is serialized only as part of another element, never as a
    ''' document of its own.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class MatrixColumnInfoDataBind

        Private aliasField As String

        Private dataBoundField As Boolean

        Private tableNameField As String

        ''' <summary>
        ''' Alias is a Visual Basic keyword, hence the brackets; the element name is still Alias.
        ''' </summary>
        Public Property [Alias]() As String
            Get
                Return Me.aliasField
            End Get
            Set(value As String)
                Me.aliasField = value
            End Set
        End Property

        Public Property DataBound() As Boolean
            Get
                Return Me.dataBoundField
            End Get
            Set(value As Boolean)
                Me.dataBoundField = value
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return Me.tableNameField
            End Get
            Set(value As String)
                Me.tableNameField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Pairs a description with a value, both strings that stay Nothing when their element is
    ''' absent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class MatrixColumnInfoValidValue

        Private descriptionField As String

        Private valueField As String

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(value As String)
                Me.descriptionField = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set(value As String)
                Me.valueField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A row of the matrix: a visibility flag plus its cell values, held in a List rather than an
    ''' array so code can add cells one at a time.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class MatrixRow

        Private visibleField As Boolean

        ''' <summary>
        ''' Stays Nothing for a row built in code until a list is assigned.
        ''' </summary>
        Private columnsField As List(Of MatrixRowColumn)

        Public Property Visible() As Boolean
            Get
                Return Me.visibleField
            End Get
            Set(value As Boolean)
                Me.visibleField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as a Columns element with one Column element per entry; Nothing entries are
        ''' left out.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Column", IsNullable:=False)> _
        Public Property Columns() As List(Of MatrixRowColumn)
            Get
                Return Me.columnsField
            End Get
            Set(value As List(Of MatrixRowColumn))
                Me.columnsField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One cell of a row, pairing an ID with its value; the value is kept as a string whatever the
    ''' data shown in the cell.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class MatrixRowColumn

        Private idField As String

        Private valueField As String

        Public Property ID() As String
            Get
                Return Me.idField
            End Get
            Set(value As String)
                Me.idField = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set(value As String)
                Me.valueField = value
            End Set
        End Property

    End Class


#Enable Warning IDE1006 ' Stili di denominazione


End Namespace
