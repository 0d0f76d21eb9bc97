// Stand-in for DevExpress DevExpress.Data.Filtering.Helpers (called members only): ExpressionEvaluator, which tells
// whether an object fits criteria, reading its properties through the given property descriptors.
// Comparisons: numbers of any type compare by value (as double when either is a float or double, else as decimal);
// otherwise the right value is converted to the left one's type (invariant culture; "70" against a decimal is 70), or
// the left to the right one's; an enum compares by name with text and by number with numbers. Any comparison with
// null is false; Is Null / IsNull / IsNullOrEmpty test for null. Text compares ordinally and, unless caseSensitive is
// false, case-sensitively: DevExpress's public docs leave this class's default unstated, so the plain .NET string
// comparison is kept.
using System;
using System.ComponentModel;
using System.Globalization;

namespace DevExpress.Data.Filtering.Helpers
{
    public class ExpressionEvaluator
    {
        private readonly PropertyDescriptorCollection properties;
        private readonly CriteriaOperator criteria;

        public ExpressionEvaluator(PropertyDescriptorCollection properties, CriteriaOperator criteria, bool caseSensitive = true)
        {
            this.properties = properties;
            this.criteria = criteria;
            CaseSensitive = caseSensitive;
        }

        public ExpressionEvaluator(PropertyDescriptorCollection properties, string criteria, bool caseSensitive = true)
            : this(properties, CriteriaOperator.Parse(criteria), caseSensitive)
        {
        }

        internal bool CaseSensitive { get; }

        // Empty criteria hold no condition, so every object fits them.
        public bool Fit(object theObject) => criteria == null || true.Equals(criteria.Evaluate(this, theObject));

        // [A.B] reads A through the given descriptors, then B of A's value; a null on the way gives null.
        internal object GetPropertyValue(object theObject, string path)
        {
            var value = theObject;
            var descriptors = properties;
            foreach (var name in path.Split('.'))
            {
                if (value == null)
                {
                    return null;
                }
                var descriptor = descriptors.Find(name, false);
                if (descriptor == null)
                {
                    throw new ArgumentException("Criteria: property '" + name + "' not found on " + value.GetType().Name);
                }
                value = descriptor.GetValue(value);
                descriptors = value == null ? null : TypeDescriptor.GetProperties(value);
            }
            return value;
        }

        // The order of two non-null values; values that cannot be brought to one type throw.
        internal int Compare(object left, object right)
        {
            var c = CultureInfo.InvariantCulture;
            if (left is Enum || right is Enum)
            {
                Func<object, object, object> plain = (value, other) => !(value is Enum) ? value : other is string ? value.ToString() : (object)Convert.ToInt64(value, c);
                return Compare(plain(left, right), plain(right, left));
            }
            if (IsNumber(left) && IsNumber(right))
            {
                return left is double || left is float || right is double || right is float
                    ? Convert.ToDouble(left, c).CompareTo(Convert.ToDouble(right, c))
                    : Convert.ToDecimal(left, c).CompareTo(Convert.ToDecimal(right, c));
            }
            if (left is char || right is char)
            {
                return Compare(Convert.ToString(left, c), Convert.ToString(right, c));
            }
            if (left is string && right is string)
            {
                return string.Compare((string)left, (string)right, CaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase);
            }
            if (left.GetType() == right.GetType() && left is IComparable)
            {
                return ((IComparable)left).CompareTo(right);
            }
            object converted;
            if (TryConvert(right, left.GetType(), out converted))
            {
                return Compare(left, converted);
            }
            if (TryConvert(left, right.GetType(), out converted))
            {
                return Compare(converted, right);
            }
            throw new InvalidOperationException("Criteria: cannot compare " + left.GetType().Name + " with " + right.GetType().Name);
        }

        private static bool IsNumber(object value)
        {
            return value is int || value is decimal || value is double || value is long || value is float || value is short
                || value is byte || value is uint || value is ulong || value is ushort || value is sbyte;
        }

        private static bool TryConvert(object value, Type type, out object converted)
        {
            converted = null;
            if (!(value is IConvertible) || !typeof(IComparable).IsAssignableFrom(type) || !typeof(IConvertible).IsAssignableFrom(type))
            {
                return false;
            }
            try
            {
                converted = Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
                return true;
            }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException)
            {
                return false;
            }
        }
    }
}
