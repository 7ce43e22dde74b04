/*
 * Builds an OData query string for a resource path from select, expand and order-by field lists, a
 * single filter expression and optional top and skip counts, joined as resource?option=value pairs
 * in a fixed order. Filters can be given raw or composed through the nested FilterBuilder. There,
 * Property picks a field, OperatorSelector picks a comparison, and ValueAppender formats the value
 * via ValueFormatter and appends the fragment back to the same FilterBuilder. The Build methods
 * only read state, so they can be called repeatedly, and encoding touches option values only.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Globalization;

namespace VELLANIA.ServiceLayerClient.Utils
{
    /// <summary>
    /// Fluent builder for OData query strings (<c>$select</c>, <c>$filter</c>, <c>$orderby</c>, <c>$expand</c>,
    /// <c>$top</c> and <c>$skip</c>) aimed at SAP Business One Service Layer.
    ///
    /// String literals are quoted and escaped; the result is the resource followed by <c>?</c> and the query options.
    /// </summary>
    public class ODataQueryBuilder
    {
        public class FilterBuilder
        {
            /// <summary>
            /// Holds the filter text in call order; conditions and logical operators are appended
            /// as given, with no grouping or validation.
            /// </summary>
            private readonly StringBuilder _sb = new StringBuilder();

            /// <summary>
            /// Internal, so filter builders are only created by ODataQueryBuilder.Filter.
            /// </summary>
            internal FilterBuilder()
            {
            }

            public OperatorSelector Property(string name)
            {
                if (string.IsNullOrWhiteSpace(name))
                    throw new ArgumentException(nameof(name));
                // The trimmed name is used as is; it is not checked beyond being non-blank.
                return new OperatorSelector(this, name.Trim());
            }

            public FilterBuilder And()
            {
                AppendLogical("and");
                return this;
            }

            public FilterBuilder Or()
            {
                AppendLogical("or");
                return this;
            }

            /// <summary>
            /// The operator is dropped only while the buffer is empty, so a filter never begins
            /// with and/or; every later call appends " and " or " or ".
            /// </summary>
            private void AppendLogical(string op)
            {
                if (_sb.Length == 0)
                    return; // ignore leading operators
                _sb.Append(' ').Append(op).Append(' ');
            }

            /// <summary>
            /// Adds no separator, so callers place And() or Or() between conditions to get a valid
            /// expression.
            /// </summary>
            internal void AppendCondition(string fragment)
            {
                _sb.Append(fragment);
            }

            /// <summary>
            /// Blank input is skipped; other text is trimmed and appended without quoting or
            /// escaping.
            /// </summary>
            public FilterBuilder Raw(string rawExpression)
            {
                if (!string.IsNullOrWhiteSpace(rawExpression))
                    AppendCondition(rawExpression.Trim());
                return this;
            }

            public string Build() => _sb.ToString();
        }

        public class OperatorSelector
        {
            private readonly FilterBuilder _parent;
            private readonly string _property;

            internal OperatorSelector(FilterBuilder parent, string property)
            {
                _parent = parent;
                _property = property;
            }

            public ValueAppender Eq() => new ValueAppender(_parent, _property, "eq", ValueAppenderMode.Binary);
            public ValueAppender Ne() => new ValueAppender(_parent, _property, "ne", ValueAppenderMode.Binary);
            public ValueAppender Gt() => new ValueAppender(_parent, _property, "gt", ValueAppenderMode.Binary);
            public ValueAppender Ge() => new ValueAppender(_parent, _property, "ge", ValueAppenderMode.Binary);
            public ValueAppender Lt() => new ValueAppender(_parent, _property, "lt", ValueAppenderMode.Binary);
            public ValueAppender Le() => new ValueAppender(_parent, _property, "le", ValueAppenderMode.Binary);

            public ValueAppender Contains() => new ValueAppender(_parent, _property, "contains", ValueAppenderMode.Function);
            public ValueAppender StartsWith() => new ValueAppender(_parent, _property, "startswith", ValueAppenderMode.Function);
            public ValueAppender EndsWith() => new ValueAppender(_parent, _property, "endswith", ValueAppenderMode.Function);

            /// <summary>
            /// Expands to an or-chain of eq comparisons wrapped in parentheses so it combines
            /// correctly with and. For example, In(1, 2) on Status gives "(Status eq 1 or Status eq
            /// 2)". A null or empty list appends nothing.
            /// </summary>
            public FilterBuilder In(params object[] values)
            {
                if (values == null || values.Length == 0)
                    return _parent;
                var formattedValues = values.Select(ValueFormatter.FormatValue).ToArray();
                var comparisons = formattedValues
                    .Select(v => _property + " eq " + v);
                var condition = "(" + string.Join(" or ", comparisons) + ")";
                _parent.AppendCondition(condition);
                return _parent;
            }
        }

        /// <summary>
        /// Binary writes "property op value"; Function writes "op(property,value)".
        /// </summary>
        internal enum ValueAppenderMode
        {
            Binary,
            Function
        }

        public class ValueAppender
        {
            private readonly FilterBuilder _parent;
            private readonly string _property;
            private readonly string _operator;
            private readonly ValueAppenderMode _mode;

            internal ValueAppender(FilterBuilder parent, string property, string op, ValueAppenderMode mode)
            {
                _parent = parent;
                _property = property;
                _operator = op;
                _mode = mode;
            }

            /// <summary>
            /// The typed overloads box into Value(object), so a null string reaches the formatter
            /// as null and becomes the literal null rather than ''.
            /// </summary>
            public FilterBuilder Value(string value) => Value((object)value);
            public FilterBuilder Value(int value) => Value((object)value);
            public FilterBuilder Value(long value) => Value((object)value);
            public FilterBuilder Value(decimal value) => Value((object)value);
            public FilterBuilder Value(double value) => Value((object)value);
            public FilterBuilder Value(bool value) => Value((object)value);
            public FilterBuilder Value(DateTime value) => Value((object)value);
            public FilterBuilder Value(Guid value) => Value((object)value);

            public FilterBuilder Value(object value)
            {
                var formatted = ValueFormatter.FormatValue(value);
                string fragment;
                if (_mode == ValueAppenderMode.Binary)
                {
                    fragment = _property + " " + _operator + " " + formatted;
                }
                else // Function
                {
                    // For example, Contains() on CardName with "ab" yields
                    // "contains(CardName,'ab')".
                    fragment = _operator + "(" + _property + "," + formatted + ")";
                }
                _parent.AppendCondition(fragment);
                return _parent;
            }
        }

        internal static class ValueFormatter
        {
            /// <summary>
            /// Checks the exact runtime type. A boxed nullable number arrives as its underlying
            /// type, while enums and other types fall through to the quoted ToString() form.
            /// </summary>
            public static string FormatValue(object value)
            {
                if (value == null)
                    return "null";
                var type = value.GetType();
                if (type == typeof(string))
                    return Quote((string)value);
                if (type == typeof(bool))
                    return (bool)value ? "true" : "false";
                if (type == typeof(DateTime))
                {
                    var dt = (DateTime)value;
                    // Local and Unspecified kinds are converted to UTC, then written in round-trip
                    // "o" format inside quotes, so the server receives a string literal ending in
                    // Z.
                    dt = dt.ToUniversalTime();
                    return Quote(dt.ToString("o"));
                }
                if (type == typeof(Guid))
                    return Quote(value.ToString());
                // Invariant culture fixes the decimal separator, e.g. 1.5 is written "1.5" even
                // where the current culture uses a comma.
                if (IsNumeric(type))
                    return Convert.ToString(value, CultureInfo.InvariantCulture);
                // Fallback: treat as string
                return Quote(value.ToString());
            }

            private static bool IsNumeric(Type t)
            {
                return t == typeof(byte) || t == typeof(sbyte) || t == typeof(short) || t == typeof(ushort) ||
                       t == typeof(int) || t == typeof(uint) || t == typeof(long) || t == typeof(ulong) ||
                       t == typeof(float) || t == typeof(double) || t == typeof(decimal);
            }

            private static string Quote(string s)
            {
                if (s == null)
                    return "''";
                // Doubles each single quote as OData literals require, so it's becomes 'it''s'.
                return "'" + s.Replace("'", "''") + "'";
            }
        }

        private readonly string _resource;
        /// <summary>
        /// Holds one expression, and each Filter call replaces it rather than combining with the
        /// previous one; null or blank means no $filter option.
        /// </summary>
        private string _filter;
        /// <summary>
        /// Select, OrderBy and Expand add to these lists on every call, trimming entries and
        /// skipping blank ones, so repeated calls accumulate.
        /// </summary>
        private readonly List<string> _select = new List<string>();
        private readonly List<string> _orderBy = new List<string>();
        private readonly List<string> _expand = new List<string>();
        /// <summary>
        /// Null means the option is left out; Top(0) still emits $top=0.
        /// </summary>
        private int? _top;
        private int? _skip;

        private ODataQueryBuilder(string resource)
        {
            _resource = resource;
        }

        public static ODataQueryBuilder For(string resource)
        {
            if (string.IsNullOrWhiteSpace(resource))
                throw new ArgumentException(nameof(resource));
            return new ODataQueryBuilder(resource);
        }

        public ODataQueryBuilder Select(params string[] fields)
        {
            if (fields != null)
            {
                foreach (var f in fields)
                {
                    if (!string.IsNullOrWhiteSpace(f))
                        _select.Add(f.Trim());
                }
            }
            return this;
        }

        public ODataQueryBuilder Expand(params string[] entities)
        {
            if (entities != null)
            {
                foreach (var e in entities)
                {
                    if (!string.IsNullOrWhiteSpace(e))
                        _expand.Add(e.Trim());
                }
            }
            return this;
        }

        public ODataQueryBuilder OrderBy(params string[] fields)
        {
            if (fields != null)
            {
                foreach (var f in fields)
                {
                    if (!string.IsNullOrWhiteSpace(f))
                        _orderBy.Add(f.Trim());
                }
            }
            return this;
        }

        public ODataQueryBuilder Top(int top)
        {
            // Negative counts are rejected; the last accepted call wins.
            if (top < 0)
                throw new ArgumentOutOfRangeException(nameof(top));
            _top = top;
            return this;
        }

        public ODataQueryBuilder Skip(int skip)
        {
            if (skip < 0)
                throw new ArgumentOutOfRangeException(nameof(skip));
            _skip = skip;
            return this;
        }

        public ODataQueryBuilder Filter(Action<FilterBuilder> build)
        {
            if (build == null)
                throw new ArgumentNullException(nameof(build));
            var fb = new FilterBuilder();
            // The callback runs immediately, and whatever text it built, even empty, replaces the
            // current filter; an empty result produces no $filter option.
            build(fb);
            _filter = fb.Build();
            return this;
        }

        public ODataQueryBuilder Filter(string rawFilter)
        {
            // Blank input clears any earlier filter, whether built or raw.
            _filter = string.IsNullOrWhiteSpace(rawFilter) ? null : rawFilter.Trim();
            return this;
        }

        public string BuildPlain() => BuildInternal(false);

        public string BuildEncoded() => BuildInternal(true);

        public string BuildAuto() => BuildInternal(NeedsEncoding());

        /// <summary>
        /// Checks each select, order-by and expand entry and the filter against the unreserved set;
        /// top and skip are digits and are not checked. Entries are tested one by one, so the
        /// commas that later join them never trigger encoding on their own.
        /// </summary>
        public bool NeedsEncoding()
        {
            foreach (var list in new[] { _select, _orderBy, _expand })
            {
                if (list.Any(RequiresEncoding))
                    return true;
            }
            if (!string.IsNullOrEmpty(_filter) && RequiresEncoding(_filter))
                return true;
            return false;
        }

        private bool RequiresEncoding(string value)
        {
            if (string.IsNullOrEmpty(value))
                return false;
            // Basic unreserved: A-Z a-z 0-9 - _ . ~
            for (int i = 0; i < value.Length; i++)
            {
                char c = value[i];
                bool unreserved = (c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || (c >= '0' && c <= '9') ||
                                   c == '-' || c == '_' || c == '.' || c == '~';
                if (!unreserved)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Options are always written in the order select, filter, orderby, expand, top, skip; with
        /// no options the bare resource is returned without a '?'.
        /// </summary>
        private string BuildInternal(bool encode)
        {
            var parts = new List<string>();
            if (_select.Count > 0)
                parts.Add("$select=" + string.Join(",", _select));
            if (!string.IsNullOrWhiteSpace(_filter))
                parts.Add("$filter=" + _filter);
            if (_orderBy.Count > 0)
                parts.Add("$orderby=" + string.Join(",", _orderBy));
            if (_expand.Count > 0)
                parts.Add("$expand=" + string.Join(",", _expand));
            if (_top.HasValue)
                parts.Add("$top=" + _top.Value);
            if (_skip.HasValue)
                parts.Add("$skip=" + _skip.Value);

            if (parts.Count == 0)
                return _resource; // No query options

            if (encode)
            {
                for (int i = 0; i < parts.Count; i++)
                {
                    var part = parts[i];
                    // Splits at the first '=', which always ends the key, so any '=' inside the
                    // value stays in the escaped part. Only the value is escaped, which keeps the
                    // $ and = of the key readable. For example, "$filter=Name eq 1" becomes
                    // "$filter=Name%20eq%201".
                    int eq = part.IndexOf('=');
                    if (eq > 0)
                    {
                        var key = part.Substring(0, eq);
                        var val = part.Substring(eq + 1);
                        parts[i] = key + "=" + Uri.EscapeDataString(val);
                    }
                }
            }

            // The resource itself is never escaped.
            return _resource + "?" + string.Join("&", parts);
        }
    }
}
