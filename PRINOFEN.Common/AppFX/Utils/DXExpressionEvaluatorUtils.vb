' Evaluates DevExpress criteria text against .NET objects, lists the property names an expression
' refers to, and checks an expression for errors against the properties of a type. Filters and
' expressions are run by ExpressionEvaluator over a PropertyDescriptorCollection. An empty filter
' is first turned into "True". Property names come from a walk over the parsed criteria tree by a
' nested patcher that records each OperandProperty it meets. Validation gives the expression
' editor's validator an ObjectIDataColumnInfoWrapper whose child columns mirror the properties of
' T, so names in the expression are checked against them.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.LookAndFeel
Imports DevExpress.DataAccess.UI.ExpressionEditor
Imports DevExpress.XtraEditors.ExpressionEditor
Imports DevExpress.DataAccess.ExpressionEditor
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.DataAccess.UI.Native.ExpressionEditor
Imports System.Reflection

Namespace AppFX.Utils
Public Class DXExpressionEvaluatorUtils

    ''' <summary>
    ''' Walks a criteria tree with the DevExpress lazy patcher and keeps, as a side effect, the name
    ''' of each property operand it reaches. The other overrides drop a node by returning Nothing
    ''' when a child it needs came back as Nothing, and otherwise hand back the node unchanged.
    ''' </summary>
    Private Class CriteriaPatcherGetProperties
        Inherits ClientCriteriaLazyPatcherBase.AggregatesCommonProcessingBase

        ''' <summary>
        ''' Names are kept in the order first met, each once. The Contains check uses ordinary
        ''' case-sensitive string equality, so "Name" and "name" are both kept.
        ''' </summary>
        Public ReadOnly Properties As List(Of String)

        Private Sub New()
            Properties = New List(Of String)()
        End Sub

        ''' <summary>
        ''' A fresh instance per call keeps names from earlier calls out of the list. The tree
        ''' returned by Process is ignored; only the collected names are used.
        ''' </summary>
        Public Shared Function GetList(ByVal source As CriteriaOperator) As List(Of String)
            Dim c As New CriteriaPatcherGetProperties()
            c.Process(source)
            Return c.Properties
        End Function

        Private Shared Function IsNull(ByVal theOperator As CriteriaOperator) As Boolean
            Return theOperator Is Nothing
        End Function


        ''' <summary>
        ''' The operand is returned as is, so parent nodes see their child unchanged by reference
        ''' and keep themselves.
        ''' </summary>
        Public Overrides Function Visit(ByVal theOperand As OperandProperty) As CriteriaOperator
            If Not Properties.Contains(theOperand.PropertyName) Then
                Properties.Add(theOperand.PropertyName)
            End If
            Return theOperand
        End Function

        Public Overrides Function Visit(ByVal theOperand As AggregateOperand) As CriteriaOperator
            ' Visiting the collection property first records its name, e.g. "Orders" for
            ' [Orders][[Qty] > 1].Count(), before the base class handles the aggregate's
            ' condition.
            If Not IsNull(theOperand.CollectionProperty) AndAlso IsNull(Visit(theOperand.CollectionProperty)) Then
                Return Nothing
            End If

            Dim result As CriteriaOperator = MyBase.Visit(theOperand)
            ' A base result that is not the same instance counts as a rewritten aggregate and is
            ' dropped.
            If Object.ReferenceEquals(theOperand, result) Then
                Return theOperand
            Else
                Return Nothing
            End If
        End Function



        Public Overrides Function Visit(ByVal theOperator As BetweenOperator) As CriteriaOperator
            ' The base visits the three expressions first; if any of them comes back as Nothing,
            ' the whole Between is dropped.
            theOperator = CType(MyBase.Visit(theOperator), BetweenOperator)
            If IsNull(theOperator.BeginExpression) OrElse IsNull(theOperator.EndExpression) OrElse IsNull(theOperator.TestExpression) Then
                Return Nothing
            Else
                Return theOperator
            End If
        End Function

        Public Overrides Function Visit(ByVal theOperator As BinaryOperator) As CriteriaOperator
            ' Same pruning as Between: a comparison missing either side is dropped.
            theOperator = CType(MyBase.Visit(theOperator), BinaryOperator)
            If IsNull(theOperator.LeftOperand) OrElse IsNull(theOperator.RightOperand) Then
                Return Nothing
            Else
                Return theOperator
            End If
        End Function

        Public Overrides Function Visit(ByVal theOperator As FunctionOperator) As CriteriaOperator
            Dim result As FunctionOperator = CType(MyBase.Visit(theOperator), FunctionOperator)

            ' Any rewrite of an argument by the base causes the function call to be dropped, as
            ' with aggregates.
            If Not Object.ReferenceEquals(theOperator, result) Then
                Return Nothing
            End If

            Return result
        End Function

        Public Overrides Function Visit(ByVal theOperator As InOperator) As CriteriaOperator
            Dim result As InOperator = CType(MyBase.Visit(theOperator), InOperator)
            ' Without a left side the In has nothing to test, so it is dropped.
            If IsNull(result.LeftOperand) Then
                Return Nothing
            ElseIf Object.ReferenceEquals(theOperator.Operands, result.Operands) Then
                Return theOperator
            Else
                ' Dropped operands are removed. For example, [A] In (1, x), where x came back as
                ' Nothing, leaves one operand and becomes [A] = 1; if no operand is left, the node
                ' is dropped. The rebuilt node reuses the original left side.
                Dim operands As CriteriaOperatorCollection = RemoveEmptyOperands(result.Operands)
                If operands.Count = 0 Then
                    Return Nothing
                ElseIf operands.Count = 1 Then
                    Return New BinaryOperator(theOperator.LeftOperand, operands(0), BinaryOperatorType.Equal)
                Else
                    Return New InOperator(theOperator.LeftOperand, operands)
                End If
            End If
        End Function

        Public Overrides Function Visit(ByVal theOperator As UnaryOperator) As CriteriaOperator
            theOperator = CType(MyBase.Visit(theOperator), UnaryOperator)
            ' A unary operator whose operand was dropped is dropped too.
            If IsNull(theOperator.Operand) Then
                Return Nothing
            Else
                Return theOperator
            End If
        End Function

        ''' <summary>
        ''' Copies the non-Nothing operands into a new collection, keeping their original order.
        ''' </summary>
        Private Shared Function RemoveEmptyOperands(ByVal source As CriteriaOperatorCollection) As CriteriaOperatorCollection
            Dim result As CriteriaOperatorCollection = New CriteriaOperatorCollection()
            For Each op As CriteriaOperator In source
                If Not IsNull(op) Then
                    result.Add(op)
                End If
            Next

            Return result
        End Function
    End Class

    Public Shared Function EvaluateFilterExpression(ByVal oggetto As Object, ByVal criterio As String) As Boolean

        ' Descriptors are read from the instance rather than only from its type, so instance-level
        ' property descriptors are usable in the filter.
        Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(oggetto)

        ' ParseCriteriaDX maps an empty or Nothing filter to "True", so such a filter matches
        ' every object.
        Dim evaluator As New DevExpress.Data.Filtering.Helpers.ExpressionEvaluator(properties, ParseCriteriaDX(criterio), False)

        ' Fit reports whether the object satisfies the filter.
        Dim result As Boolean = evaluator.Fit(oggetto)

        Return result

    End Function


    Public Shared Function EvaluateExpression(Of TObject, TReturn)(obj As TObject, expression As String) As TReturn

        ' Unlike EvaluateFilterExpression, descriptors are obtained per TObject through the helper
        ' instead of from the instance, and an empty expression is passed on unchanged.
        Dim properties As PropertyDescriptorCollection = Library.Helpers.Object.TypeDescriptorHelper(Of TObject).Properties

        Dim evaluator As DevExpress.Data.Filtering.Helpers.ExpressionEvaluator = New DevExpress.Data.Filtering.Helpers.ExpressionEvaluator(properties, expression, False)
        Dim result As TReturn
        Dim value As Object = evaluator.Evaluate(obj)
        ' A result already of type TReturn is cast directly. Otherwise CType applies the Visual
        ' Basic conversion, e.g. an Integer 5 requested as Decimal becomes 5D. A value with no
        ' conversion throws InvalidCastException.
        If TypeOf value Is TReturn Then
            result = DirectCast(value, TReturn)
        Else
            result = CType(value, TReturn)
        End If

        Return result

    End Function

    Public Shared Function GetPropertiesFromExpression(expression As String) As IList(Of String)
        ' Parse errors from CriteriaOperator.Parse reach the caller unchanged.
        Return GetPropertiesFromExpression(DevExpress.Data.Filtering.CriteriaOperator.Parse(expression))
    End Function

    Private Shared Function GetPropertiesFromExpression(expression As CriteriaOperator) As IList(Of String)
        Return CriteriaPatcherGetProperties.GetList(expression)
    End Function

    Public Shared Function ValidateExpression(Of T)(lookAndFeel As UserLookAndFeel, expression As String, ByRef validationErrors As IList(Of String)) As Boolean
        ' With no attribute filter, every property the reflection helper returns for T becomes a
        ' column.
        Return ValidateExpression(Of T)(lookAndFeel, expression, Nothing, validationErrors)
    End Function

    Public Shared Function ValidateExpression(Of T)(lookAndFeel As UserLookAndFeel, expression As String, attributeTypeColumnsFilter As Type, ByRef validationErrors As IList(Of String)) As Boolean

        ' The list is always replaced with a new one, so on success the caller receives an empty
        ' list rather than its earlier contents.
        validationErrors = New List(Of String)

        ' The wrapper gives the editor the expression plus one child column per property of T,
        ' named after the property and typed by it.
        Dim columnInfoWrapper As ObjectIDataColumnInfoWrapper(Of T) = New ObjectIDataColumnInfoWrapper(Of T)(expression, attributeTypeColumnsFilter)
        ' The control is never shown; it only supplies an editor context. It is disposed when the
        ' method returns, including on a return from inside the block.
        Using expressionEditorControl As ExpressionEditorControl = New ExpressionEditorControl()

            expressionEditorControl.Context = ExpressionEditorHelper.GetExpressionEditorContext(lookAndFeel, columnInfoWrapper)
            Dim validation = expressionEditorControl.Context.CriteriaOperatorValidatorProvider.GetCriteriaOperatorValidator(expressionEditorControl.Context)
            ' The cast assumes the provider's validator is a CriteriaOperatorValidator; any other
            ' type throws InvalidCastException.
            Dim errorValidator As CriteriaOperatorValidator = CType(validation, CriteriaOperatorValidator)
            errorValidator.Validate(expression)
            ' Each error's text is copied in the validator's order, and the method reports
            ' failure.
            If errorValidator.Count > 0 Then
                For count = 0 To errorValidator.Count - 1
                    validationErrors.Add(errorValidator.Item(count).Text)
                Next
                Return False
            End If

            Return True

        End Using

    End Function

    ''' <summary>
    ''' Visual Basic string equality treats Nothing as equal to "", so both become "True", which
    ''' every object fits. Any other text, including whitespace, passes through unchanged.
    ''' </summary>
    Private Shared Function ParseCriteriaDX(criteria As String) As String

        If criteria = "" Then
            Return "True"
        Else
            Return criteria
        End If

    End Function

End Class

''' <summary>
''' Root column description handed to the expression editor. It carries the expression being edited
''' and lists the properties of T as child columns. Its own caption, field name and name are empty,
''' and its type is Object.
''' </summary>
Public Class ObjectIDataColumnInfoWrapper(Of T)
    Implements IDataColumnInfo

    ''' <summary>
    ''' Each wrapper owns its own controller instance, which the Controller property returns.
    ''' </summary>
    Private _Controller As DevExpress.Data.DataControllerBase = New DevExpress.Data.DataControllerBase
    Private _Expression As String
    ''' <summary>
    ''' When Nothing, Columns takes every property from the reflection helper; otherwise this type
    ''' is passed to the helper as a filter.
    ''' </summary>
    Private _AttributeTypeColumnsFilter As Type

    Public Sub New(expression As String)
        MyBase.New()
        _Expression = expression
    End Sub

    Public Sub New(expression As String, attributeTypeColumnsFilter As Type)
        Me.New(expression)
        _AttributeTypeColumnsFilter = attributeTypeColumnsFilter
    End Sub

    ''' <summary>
    ''' Rebuilt on every read, so each access returns a new list of new child objects.
    ''' </summary>
    Public ReadOnly Property Columns As List(Of IDataColumnInfo) Implements IDataColumnInfo.Columns

        Get

            Dim properties As IList(Of PropertyInfo)
            If _AttributeTypeColumnsFilter Is Nothing Then
                properties = Library.Helpers.Object.ReflectionHelper(Of T).GetProperties
            Else
                properties = Library.Helpers.Object.ReflectionHelper(Of T).GetProperties(_AttributeTypeColumnsFilter)
            End If

            Dim result As New List(Of IDataColumnInfo)

            For Each prop As PropertyInfo In properties
                ' The property name becomes the child's caption, field name and name, so
                ' expressions refer to it as [PropertyName].
                result.Add(New ObjectPropertyIDataColumnInfoWrapper(prop.PropertyType, prop.Name))
            Next

            Return result

        End Get
    End Property

    Public ReadOnly Property UnboundExpression As String Implements IDataColumnInfo.UnboundExpression

        Get

            ' The expression given to the constructor, exposed as this column's unbound
            ' expression.
            Return _Expression

        End Get

    End Property

    Public ReadOnly Property Caption As String Implements IDataColumnInfo.Caption

        Get
            Return String.Empty
        End Get

    End Property

    Public ReadOnly Property FieldName As String Implements IDataColumnInfo.FieldName

        Get
            ' Field name and name both come from Caption, so all three are empty.
            Return Caption
        End Get

    End Property

    Public ReadOnly Property Name As String Implements IDataColumnInfo.Name

        Get
            Return Caption
        End Get
    End Property

    Public ReadOnly Property FieldType As Type Implements IDataColumnInfo.FieldType

        Get
            Return GetType(Object)
        End Get

    End Property

    Public ReadOnly Property Controller As DevExpress.Data.DataControllerBase Implements IDataColumnInfo.Controller

        Get
            Return _Controller
        End Get

    End Property

    ''' <summary>
    ''' Leaf column for one property: it has no child columns, no controller and no expression of
    ''' its own.
    ''' </summary>
    Public Class ObjectPropertyIDataColumnInfoWrapper
        Implements IDataColumnInfo

        Private _PropType As Type
        Private _Caption As String

        ''' <summary>
        ''' When built with only a caption, FieldType stays Nothing.
        ''' </summary>
        Public Sub New(caption As String)
            MyBase.New()
            _Caption = caption
        End Sub

        Public Sub New(propType As Type, caption As String)
            Me.New(caption)

            _PropType = propType

        End Sub


        Public ReadOnly Property Caption As String Implements IDataColumnInfo.Caption
            Get
                Return _Caption
            End Get
        End Property

        Public ReadOnly Property Columns As List(Of IDataColumnInfo) Implements IDataColumnInfo.Columns
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Controller As DevExpress.Data.DataControllerBase Implements IDataColumnInfo.Controller
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property FieldName As String Implements IDataColumnInfo.FieldName
            Get
                Return Caption
            End Get
        End Property

        Public ReadOnly Property FieldType As Type Implements IDataColumnInfo.FieldType
            Get
                Return _PropType
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IDataColumnInfo.Name
            Get
                Return Caption
            End Get
        End Property


        Public ReadOnly Property UnboundExpression As String Implements IDataColumnInfo.UnboundExpression
            Get
                Return String.Empty
            End Get
        End Property
    End Class

End Class
End Namespace
