// Stand-in for DevExpress.Data (criteria objects, unbound column types) and the expression editor of DevExpress.DataAccess.
// There is no criteria language here: Parse only picks out the [Property] references, and the evaluator knows True and False.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
    public class DataControllerBase { }
    public class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs(CollectionChangeAction action, int controllerRow) { Action = action; ControllerRow = controllerRow; }
        public CollectionChangeAction Action { get; }
        public int ControllerRow { get; }
    }
    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);

    public interface IDataColumnInfo
    {
        string Caption { get; }
        List<IDataColumnInfo> Columns { get; }
        DataControllerBase Controller { get; }
        string FieldName { get; }
        Type FieldType { get; }
        string Name { get; }
        string UnboundExpression { get; }
    }
}

namespace DevExpress.Data.Filtering
{
    public enum BinaryOperatorType { Equal, NotEqual, Greater, Less, LessOrEqual, GreaterOrEqual, Plus, Minus, Multiply, Divide }
    public enum UnaryOperatorType { Not, Minus, Plus, IsNull, BitwiseNot }

    public abstract class CriteriaOperator
    {
        /// <summary>Builds a group of the [Property] references the text names; no criteria language is parsed.</summary>
        public static CriteriaOperator Parse(string criteria, params object[] parameters)
        {
            // Text with no [Property] reference, null included, still gives a group with no
            // operands here, whereas DevExpress's Parse returns null for empty criteria.
            var props = new CriteriaOperatorCollection();
            foreach (Match m in Regex.Matches(criteria ?? "", @"\[([^\]]+)\]")) props.Add(new OperandProperty(m.Groups[1].Value));
            return new FunctionOperator("Group", props) { Text = criteria };
        }
    }

    public class CriteriaOperatorCollection : List<CriteriaOperator> { }

    public class OperandProperty : CriteriaOperator
    {
        public OperandProperty(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; set; }
    }

    public class OperandValue : CriteriaOperator
    {
        public OperandValue(object value) { Value = value; }
        public object Value { get; set; }
    }

    public class AggregateOperand : CriteriaOperator
    {
        public OperandProperty CollectionProperty { get; set; }
        public CriteriaOperator Condition { get; set; }
    }

    public class BinaryOperator : CriteriaOperator
    {
        public BinaryOperator(CriteriaOperator left, CriteriaOperator right, BinaryOperatorType type) { LeftOperand = left; RightOperand = right; OperatorType = type; }
        public CriteriaOperator LeftOperand { get; set; }
        public CriteriaOperator RightOperand { get; set; }
        public BinaryOperatorType OperatorType { get; set; }
    }

    public class BetweenOperator : CriteriaOperator
    {
        public CriteriaOperator TestExpression { get; set; }
        public CriteriaOperator BeginExpression { get; set; }
        public CriteriaOperator EndExpression { get; set; }
    }

    public class FunctionOperator : CriteriaOperator
    {
        public FunctionOperator(string name, CriteriaOperatorCollection operands) { Name = name; Operands = operands; }
        public string Name { get; }
        public string Text { get; set; }
        public CriteriaOperatorCollection Operands { get; set; }
    }

    public class InOperator : CriteriaOperator
    {
        public InOperator(CriteriaOperator leftOperand, IEnumerable<CriteriaOperator> operands) { LeftOperand = leftOperand; Operands = new CriteriaOperatorCollection(); Operands.AddRange(operands); }
        public CriteriaOperator LeftOperand { get; set; }
        public CriteriaOperatorCollection Operands { get; set; }
    }

    public class UnaryOperator : CriteriaOperator
    {
        public UnaryOperator(UnaryOperatorType type, CriteriaOperator operand) { OperatorType = type; Operand = operand; }
        public UnaryOperatorType OperatorType { get; set; }
        public CriteriaOperator Operand { get; set; }
    }
}

namespace DevExpress.Data.Filtering.Helpers
{
    using DevExpress.Data.Filtering;

    public static class ClientCriteriaLazyPatcherBase
    {
        /// <summary>Walks a criteria tree; a Visit that changes a child returns a copy, one that drops it returns Nothing.</summary>
        public abstract class AggregatesCommonProcessingBase
        {
            public CriteriaOperator Process(CriteriaOperator op)
            {
                switch (op)
                {
                    case null: return null;
                    case OperandProperty p: return Visit(p);
                    case AggregateOperand a: return Visit(a);
                    case BetweenOperator b: return Visit(b);
                    case BinaryOperator b: return Visit(b);
                    case FunctionOperator f: return Visit(f);
                    case InOperator i: return Visit(i);
                    case UnaryOperator u: return Visit(u);
                    default: return op;
                }
            }
            public virtual CriteriaOperator Visit(OperandProperty theOperand) => theOperand;
            public virtual CriteriaOperator Visit(AggregateOperand theOperand)
            {
                var c = Process(theOperand.Condition);
                return ReferenceEquals(c, theOperand.Condition) ? theOperand : new AggregateOperand { CollectionProperty = theOperand.CollectionProperty, Condition = c };
            }
            public virtual CriteriaOperator Visit(BetweenOperator theOperator)
            {
                var t = Process(theOperator.TestExpression); var b = Process(theOperator.BeginExpression); var e = Process(theOperator.EndExpression);
                if (ReferenceEquals(t, theOperator.TestExpression) && ReferenceEquals(b, theOperator.BeginExpression) && ReferenceEquals(e, theOperator.EndExpression)) return theOperator;
                return new BetweenOperator { TestExpression = t, BeginExpression = b, EndExpression = e };
            }
            public virtual CriteriaOperator Visit(BinaryOperator theOperator)
            {
                var l = Process(theOperator.LeftOperand); var r = Process(theOperator.RightOperand);
                if (ReferenceEquals(l, theOperator.LeftOperand) && ReferenceEquals(r, theOperator.RightOperand)) return theOperator;
                return new BinaryOperator(l, r, theOperator.OperatorType);
            }
            public virtual CriteriaOperator Visit(FunctionOperator theOperator)
            {
                var ops = VisitAll(theOperator.Operands);
                return ReferenceEquals(ops, theOperator.Operands) ? theOperator : new FunctionOperator(theOperator.Name, ops);
            }
            public virtual CriteriaOperator Visit(InOperator theOperator)
            {
                var l = Process(theOperator.LeftOperand); var ops = VisitAll(theOperator.Operands);
                if (ReferenceEquals(l, theOperator.LeftOperand) && ReferenceEquals(ops, theOperator.Operands)) return theOperator;
                return new InOperator(l, ops);
            }
            public virtual CriteriaOperator Visit(UnaryOperator theOperator)
            {
                var o = Process(theOperator.Operand);
                return ReferenceEquals(o, theOperator.Operand) ? theOperator : new UnaryOperator(theOperator.OperatorType, o);
            }
            private CriteriaOperatorCollection VisitAll(CriteriaOperatorCollection source)
            {
                var result = new CriteriaOperatorCollection(); var changed = false;
                foreach (var op in source) { var v = Process(op); changed |= !ReferenceEquals(v, op); result.Add(v); }
                return changed ? result : source;
            }
        }
    }

    /// <summary>Knows only the literals True and False; the criteria language itself is not part of the stand-in.</summary>
    public class ExpressionEvaluator
    {
        private readonly string expression;
        /// <summary>
        /// The property descriptors and the case flag are ignored in this stub; DevExpress's
        /// evaluator reads the object's properties through them.
        /// </summary>
        public ExpressionEvaluator(PropertyDescriptorCollection properties, string criteria, bool caseSensitive) { expression = (criteria ?? "").Trim(); }
        public object Evaluate(object theObject)
        {
            if (string.Equals(expression, "True", StringComparison.OrdinalIgnoreCase)) return true;
            if (string.Equals(expression, "False", StringComparison.OrdinalIgnoreCase)) return false;
            throw new NotSupportedException("The expression engine is not part of the stand-in: " + expression);
        }
        public bool Fit(object theObject) => (bool)Evaluate(theObject);
    }

    public interface ICriteriaOperatorValidatorProvider
    {
        object GetCriteriaOperatorValidator(DevExpress.XtraEditors.ExpressionEditor.ExpressionEditorContext context);
    }
}

namespace DevExpress.XtraEditors.ExpressionEditor
{
    using DevExpress.Data;
    using DevExpress.Data.Filtering.Helpers;
    using DevExpress.DataAccess.ExpressionEditor;

    public class ExpressionEditorContext
    {
        public ExpressionEditorContext(IDataColumnInfo columnInfo) { ColumnInfo = columnInfo; }
        public IDataColumnInfo ColumnInfo { get; }
        public ICriteriaOperatorValidatorProvider CriteriaOperatorValidatorProvider { get; set; } = new ValidatorProvider();
        private class ValidatorProvider : ICriteriaOperatorValidatorProvider
        {
            public object GetCriteriaOperatorValidator(ExpressionEditorContext context) => new CriteriaOperatorValidator(context);
        }
    }

    public static class ExpressionEditorHelper
    {
        public static ExpressionEditorContext GetExpressionEditorContext(object lookAndFeel, IDataColumnInfo columnInfo) => new ExpressionEditorContext(columnInfo);
    }
}

namespace DevExpress.DataAccess.ExpressionEditor
{
    using DevExpress.XtraEditors.ExpressionEditor;

    public class CriteriaOperatorError { public string Text { get; set; } }

    /// <summary>Reports each [Property] the expression names that the context's columns lack.</summary>
    public class CriteriaOperatorValidator : List<CriteriaOperatorError>
    {
        private readonly ExpressionEditorContext context;
        public CriteriaOperatorValidator(ExpressionEditorContext context) { this.context = context; }
        public void Validate(string expression)
        {
            Clear();
            var names = new HashSet<string>((context.ColumnInfo?.Columns ?? new List<DevExpress.Data.IDataColumnInfo>()).Select(c => c.FieldName));
            foreach (Match m in Regex.Matches(expression ?? "", @"\[([^\]]+)\]"))
                if (!names.Contains(m.Groups[1].Value)) Add(new CriteriaOperatorError { Text = "Unknown property: " + m.Groups[1].Value });
        }
    }
}

namespace DevExpress.DataAccess.UI.ExpressionEditor
{
    using DevExpress.XtraEditors.ExpressionEditor;

    public class ExpressionEditorControl : UserControl
    {
        public ExpressionEditorContext Context { get; set; }
    }

    public class ExpressionEditorView : Form
    {
        /// <summary>
        /// The look-and-feel and presenter arguments are ignored and the form holds no editor, so
        /// nothing in this stub raises Ok, unlike DevExpress's view, which shows an expression
        /// editor.
        /// </summary>
        public ExpressionEditorView(object lookAndFeel, object presenter) { }
        public string ExpressionString { get; set; } = "";
        public event EventHandler Ok;
        public void Stop() => Close();
    }
}
