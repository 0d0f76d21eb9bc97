// Stand-in for DevExpress DevExpress.Data.Filtering (called members only): CriteriaOperator.Parse / ToString and
// OperandValue, over a tree of the criteria language's operators (the operator classes are internal: no caller names
// them). ToString writes criteria text that Parse reads back; the evaluation is done by Helpers.ExpressionEvaluator.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using DevExpress.Data.Filtering.Helpers;

namespace DevExpress.Data.Filtering
{
    public abstract class CriteriaOperator
    {
        // Empty criteria give null, as for a filter that holds no condition. "?" placeholders take the parameters in
        // order; an OperandValue parameter is used itself, so a later change of its Value shows in the criteria.
        public static CriteriaOperator Parse(string criteria, params object[] parameters)
        {
            return string.IsNullOrWhiteSpace(criteria) ? null : new CriteriaParser(criteria, parameters).Parse();
        }

        public override string ToString()
        {
            var text = new StringBuilder();
            Write(text);
            return text.ToString();
        }

        // 1 Or, 2 And, 3 Not, 4 comparisons, 5 operands and functions: an operand of lower precedence than its place
        // needs is written in parentheses.
        internal virtual int Precedence => 5;

        internal abstract void Write(StringBuilder text);

        internal abstract object Evaluate(ExpressionEvaluator evaluator, object theObject);

        internal void Write(StringBuilder text, int precedence)
        {
            if (Precedence < precedence)
            {
                text.Append('(');
                Write(text);
                text.Append(')');
            }
            else
            {
                Write(text);
            }
        }
    }

    public class OperandValue : CriteriaOperator
    {
        public OperandValue()
        {
        }

        public OperandValue(object value)
        {
            Value = value;
        }

        public object Value { get; set; }

        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject) => Value;

        // Numbers carry the type suffix the parser reads back (1.5m decimal, 1.5f float, 1L long); a double keeps a
        // decimal point.
        internal override void Write(StringBuilder text)
        {
            var c = CultureInfo.InvariantCulture;
            switch (Value)
            {
                case null: text.Append("null"); break;
                case string s: text.Append('\'').Append(s.Replace("'", "''")).Append('\''); break;
                case char ch: text.Append('\'').Append(ch == '\'' ? "''" : ch.ToString()).Append("'c"); break;
                case bool b: text.Append(b ? "True" : "False"); break;
                case decimal m: text.Append(m.ToString(c)).Append('m'); break;
                case float f: text.Append(f.ToString("R", c)).Append('f'); break;
                case long l: text.Append(l.ToString(c)).Append('L'); break;
                case double d:
                    var r = d.ToString("R", c);
                    text.Append(r).Append(r.IndexOfAny(new[] { '.', 'E', 'N', 'I' }) < 0 ? ".0" : "");
                    break;
                case DateTime dt: text.Append('#').Append(dt.ToString(dt.TimeOfDay == TimeSpan.Zero ? "yyyy-MM-dd" : "yyyy-MM-dd HH:mm:ss.FFFFFFF", c).TrimEnd('.')).Append('#'); break;
                case Enum e: text.Append(Convert.ToInt64(e, c).ToString(c)); break;
                case IFormattable n when n.GetType().IsPrimitive: text.Append(n.ToString(null, c)); break;
                default: new OperandValue(Convert.ToString(Value, c)).Write(text); break;
            }
        }
    }

    /// <summary>
    /// This class and the other operator classes below are internal in this stub. In DevExpress
    /// they are public classes that callers can construct directly.
    /// </summary>
    internal class OperandProperty : CriteriaOperator
    {
        internal readonly string PropertyName;

        internal OperandProperty(string propertyName)
        {
            PropertyName = propertyName;
        }

        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject) => evaluator.GetPropertyValue(theObject, PropertyName);

        internal override void Write(StringBuilder text) => text.Append('[').Append(PropertyName).Append(']');
    }

    internal class GroupOperator : CriteriaOperator
    {
        internal readonly bool IsOr;
        internal readonly List<CriteriaOperator> Operands;

        internal GroupOperator(bool isOr, List<CriteriaOperator> operands)
        {
            IsOr = isOr;
            Operands = operands;
        }

        internal override int Precedence => IsOr ? 1 : 2;

        // Evaluated left to right, stopping at the first operand that decides the result.
        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject)
        {
            return IsOr ? Operands.Any(o => true.Equals(o.Evaluate(evaluator, theObject)))
                        : Operands.All(o => true.Equals(o.Evaluate(evaluator, theObject)));
        }

        internal override void Write(StringBuilder text)
        {
            for (var i = 0; i < Operands.Count; i++)
            {
                text.Append(i == 0 ? "" : IsOr ? " Or " : " And ");
                Operands[i].Write(text, Precedence + 1);
            }
        }
    }

    /// <summary>
    /// In this stub, Not and Is Null each have their own class. DevExpress instead expresses both
    /// as a public UnaryOperator, of type Not or IsNull.
    /// </summary>
    internal class NotOperator : CriteriaOperator
    {
        internal readonly CriteriaOperator Operand;

        internal NotOperator(CriteriaOperator operand)
        {
            Operand = operand;
        }

        internal override int Precedence => 3;

        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject) => !true.Equals(Operand.Evaluate(evaluator, theObject));

        internal override void Write(StringBuilder text)
        {
            text.Append("Not ");
            Operand.Write(text, 3);
        }
    }

    // = <> < > <= >= and Like. A comparison that involves null is false.
    internal class BinaryOperator : CriteriaOperator
    {
        internal readonly CriteriaOperator Left, Right;
        internal readonly string Operator;

        internal BinaryOperator(CriteriaOperator left, string op, CriteriaOperator right)
        {
            Left = left;
            Operator = op;
            Right = right;
        }

        internal override int Precedence => 4;

        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject)
        {
            var left = Left.Evaluate(evaluator, theObject);
            var right = Right.Evaluate(evaluator, theObject);
            if (left == null || right == null)
            {
                return false;
            }
            if (Operator == "Like")
            {
                // % matches any run of characters, _ any one character.
                var pattern = "^" + Regex.Escape(Convert.ToString(right, CultureInfo.InvariantCulture)).Replace("%", ".*").Replace("_", ".") + "$";
                return Regex.IsMatch(Convert.ToString(left, CultureInfo.InvariantCulture), pattern,
                    RegexOptions.Singleline | (evaluator.CaseSensitive ? RegexOptions.None : RegexOptions.IgnoreCase));
            }
            var order = evaluator.Compare(left, right);
            switch (Operator)
            {
                case "=": return order == 0;
                case "<>": return order != 0;
                case "<": return order < 0;
                case ">": return order > 0;
                case "<=": return order <= 0;
                default: return order >= 0;
            }
        }

        internal override void Write(StringBuilder text)
        {
            Left.Write(text, 5);
            text.Append(' ').Append(Operator).Append(' ');
            Right.Write(text, 5);
        }
    }

    internal class InOperator : CriteriaOperator
    {
        internal readonly CriteriaOperator Operand;
        internal readonly List<CriteriaOperator> Values;

        internal InOperator(CriteriaOperator operand, List<CriteriaOperator> values)
        {
            Operand = operand;
            Values = values;
        }

        internal override int Precedence => 4;

        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject)
        {
            var value = Operand.Evaluate(evaluator, theObject);
            return value != null && Values.Select(v => v.Evaluate(evaluator, theObject)).Any(v => v != null && evaluator.Compare(value, v) == 0);
        }

        internal override void Write(StringBuilder text)
        {
            Operand.Write(text, 5);
            text.Append(" In (");
            for (var i = 0; i < Values.Count; i++)
            {
                text.Append(i == 0 ? "" : ", ");
                Values[i].Write(text, 5);
            }
            text.Append(')');
        }
    }

    // Both bounds included.
    internal class BetweenOperator : CriteriaOperator
    {
        internal readonly CriteriaOperator Operand, Begin, End;

        internal BetweenOperator(CriteriaOperator operand, CriteriaOperator begin, CriteriaOperator end)
        {
            Operand = operand;
            Begin = begin;
            End = end;
        }

        internal override int Precedence => 4;

        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject)
        {
            var value = Operand.Evaluate(evaluator, theObject);
            var begin = Begin.Evaluate(evaluator, theObject);
            var end = End.Evaluate(evaluator, theObject);
            return value != null && begin != null && end != null && evaluator.Compare(value, begin) >= 0 && evaluator.Compare(value, end) <= 0;
        }

        internal override void Write(StringBuilder text)
        {
            Operand.Write(text, 5);
            text.Append(" Between(");
            Begin.Write(text, 5);
            text.Append(", ");
            End.Write(text, 5);
            text.Append(')');
        }
    }

    internal class NullOperator : CriteriaOperator
    {
        internal readonly CriteriaOperator Operand;

        internal NullOperator(CriteriaOperator operand)
        {
            Operand = operand;
        }

        internal override int Precedence => 4;

        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject) => Operand.Evaluate(evaluator, theObject) == null;

        internal override void Write(StringBuilder text)
        {
            Operand.Write(text, 5);
            text.Append(" Is Null");
        }
    }

    // Contains, StartsWith, EndsWith (false when either text is null), IsNullOrEmpty, IsNull(x) and IsNull(x, y) (x, or y
    // when x is null).
    internal class FunctionOperator : CriteriaOperator
    {
        /// <summary>
        /// This stub knows only these five functions. The DevExpress criteria language has many
        /// more, such as Upper, Lower, Len and Substring.
        /// </summary>
        internal static readonly string[] Names = { "Contains", "StartsWith", "EndsWith", "IsNullOrEmpty", "IsNull" };

        internal readonly string Name;
        internal readonly List<CriteriaOperator> Operands;

        internal FunctionOperator(string name, List<CriteriaOperator> operands)
        {
            Name = name;
            Operands = operands;
        }

        internal override object Evaluate(ExpressionEvaluator evaluator, object theObject)
        {
            var values = Operands.Select(o => o.Evaluate(evaluator, theObject)).ToList();
            var c = CultureInfo.InvariantCulture;
            switch (Name)
            {
                case "IsNull": return values.Count == 1 ? values[0] == null : values[0] ?? values[1];
                case "IsNullOrEmpty": return values[0] == null || values[0] as string == "";
            }
            if (values[0] == null || values[1] == null)
            {
                return false;
            }
            string text = Convert.ToString(values[0], c), part = Convert.ToString(values[1], c);
            var comparison = evaluator.CaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            switch (Name)
            {
                case "Contains": return text.IndexOf(part, comparison) >= 0;
                case "StartsWith": return text.StartsWith(part, comparison);
                default: return text.EndsWith(part, comparison);
            }
        }

        internal override void Write(StringBuilder text)
        {
            text.Append(Name).Append('(');
            for (var i = 0; i < Operands.Count; i++)
            {
                text.Append(i == 0 ? "" : ", ");
                Operands[i].Write(text, 1);
            }
            text.Append(')');
        }
    }
}
