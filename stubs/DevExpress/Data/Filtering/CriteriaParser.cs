// Stand-in for DevExpress DevExpress.Data.Filtering (called members only): the reader of the criteria language behind
// CriteriaOperator.Parse, as far as workflow rules and filter controls write it:
//   [Name], [A.B] or a bare name: property; 'text' ('' for a quote), 'x'c, numbers (1, 1.5, 1.5m decimal, 1.5f float,
//   1.5d double, 1L long, -1), True, False, Null, #2015-03-22# or #2015-03-22 13:18:51#, ? (a parameter);
//   = == <> != < > <= >=, Like, Is [Not] Null, [Not] In (a, b), [Not] Between(a, b), Not / !, And / &&, Or / ||,
//   parentheses, and the functions Contains, StartsWith, EndsWith, IsNull, IsNullOrEmpty.
// Keywords and function names are read in any case. A syntax error throws FormatException.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace DevExpress.Data.Filtering
{
    internal class CriteriaParser
    {
        private enum Kind { Property, Value, Word, Symbol, Parameter, End }

        private struct Token
        {
            public Kind Kind;
            public string Text;
            public object Value;
            public int Position;
        }

        private static readonly string[] Keywords = { "And", "Or", "Not", "In", "Between", "Like", "Is", "Null", "True", "False" };
        /// <summary>
        /// Only these operator symbols are read, and the lone "-" is used only before a number, so
        /// arithmetic such as [A] + 1 or [A] - 1 throws FormatException here, unlike DevExpress,
        /// whose criteria language also has the binary +, -, *, / and % operators.
        /// </summary>
        private static readonly string[] Symbols = { "==", "<>", "!=", "<=", ">=", "&&", "||", "=", "<", ">", "(", ")", ",", "!", "-" };

        private readonly List<Token> tokens = new List<Token>();
        private readonly object[] parameters;
        private int index, parameterIndex;

        internal CriteriaParser(string criteria, object[] parameters)
        {
            this.parameters = parameters ?? new object[0];
            Tokenize(criteria);
        }

        internal CriteriaOperator Parse()
        {
            var result = ParseOr();
            if (Current.Kind != Kind.End)
            {
                throw Error("unexpected '" + Current.Text + "'");
            }
            return result;
        }

        private Token Current => tokens[index];

        private bool Is(string text) => (Current.Kind == Kind.Word || Current.Kind == Kind.Symbol) && string.Equals(Current.Text, text, StringComparison.OrdinalIgnoreCase);

        private bool Accept(params string[] texts)
        {
            if (!texts.Any(Is))
            {
                return false;
            }
            index++;
            return true;
        }

        private void Expect(string text)
        {
            if (!Accept(text))
            {
                throw Error("'" + text + "' expected");
            }
        }

        private FormatException Error(string message) => new FormatException("Criteria: " + message + " at position " + Current.Position);

        private CriteriaOperator ParseOr() => Group(true, ParseAnd, "Or", "||");

        private CriteriaOperator ParseAnd() => Group(false, ParseNot, "And", "&&");

        private CriteriaOperator Group(bool isOr, Func<CriteriaOperator> parseOperand, params string[] separators)
        {
            var operands = new List<CriteriaOperator> { parseOperand() };
            while (Accept(separators))
            {
                operands.Add(parseOperand());
            }
            return operands.Count == 1 ? operands[0] : new GroupOperator(isOr, operands);
        }

        private CriteriaOperator ParseNot() => Accept("Not", "!") ? new NotOperator(ParseNot()) : ParseComparison();

        private CriteriaOperator ParseComparison()
        {
            var left = ParseOperand();
            if (Current.Kind == Kind.Symbol && new[] { "=", "==", "<>", "!=", "<", ">", "<=", ">=" }.Contains(Current.Text))
            {
                var op = Current.Text == "==" ? "=" : Current.Text == "!=" ? "<>" : Current.Text;
                index++;
                return new BinaryOperator(left, op, ParseOperand());
            }
            if (Accept("Is"))
            {
                var negate = Accept("Not");
                Expect("Null");
                return Negate(negate, new NullOperator(left));
            }
            var not = Accept("Not");
            if (Accept("Like"))
            {
                return Negate(not, new BinaryOperator(left, "Like", ParseOperand()));
            }
            if (Accept("In"))
            {
                Expect("(");
                return Negate(not, new InOperator(left, ParseList(ParseOperand)));
            }
            if (Accept("Between"))
            {
                Expect("(");
                var bounds = ParseList(ParseOperand);
                if (bounds.Count != 2)
                {
                    throw Error("Between takes two values");
                }
                return Negate(not, new BetweenOperator(left, bounds[0], bounds[1]));
            }
            if (not)
            {
                throw Error("In, Between or Like expected");
            }
            return left;
        }

        private static CriteriaOperator Negate(bool negate, CriteriaOperator operand) => negate ? new NotOperator(operand) : operand;

        // Reads "a, b, ...)" after an opening parenthesis.
        private List<CriteriaOperator> ParseList(Func<CriteriaOperator> parseItem)
        {
            var items = new List<CriteriaOperator>();
            if (Accept(")"))
            {
                return items;
            }
            do
            {
                items.Add(parseItem());
            }
            while (Accept(","));
            Expect(")");
            return items;
        }

        private CriteriaOperator ParseOperand()
        {
            var token = Current;
            index++;
            switch (token.Kind)
            {
                case Kind.Property:
                    return new OperandProperty(token.Text);
                case Kind.Value:
                    return new OperandValue(token.Value);
                case Kind.Parameter:
                    var parameter = parameterIndex < parameters.Length ? parameters[parameterIndex] : null;
                    parameterIndex++;
                    return parameter as OperandValue ?? new OperandValue(parameter);
                case Kind.Symbol when token.Text == "(":
                    var inner = ParseOr();
                    Expect(")");
                    return inner;
                case Kind.Symbol when token.Text == "-" && Current.Kind == Kind.Value && Negative(Current.Value) != null:
                    index++;
                    return new OperandValue(Negative(tokens[index - 1].Value));
                case Kind.Word:
                    var keyword = Keywords.FirstOrDefault(k => string.Equals(k, token.Text, StringComparison.OrdinalIgnoreCase));
                    if (keyword == "True" || keyword == "False" || keyword == "Null")
                    {
                        return new OperandValue(keyword == "Null" ? null : (object)(keyword == "True"));
                    }
                    if (Accept("("))
                    {
                        var name = FunctionOperator.Names.FirstOrDefault(n => string.Equals(n, token.Text, StringComparison.OrdinalIgnoreCase));
                        if (name == null)
                        {
                            // A function name missing from FunctionOperator.Names throws
                            // FormatException here, unlike DevExpress, which also reads its wider
                            // set of criteria functions, such as Len, Upper and Iif.
                            throw Error("unknown function " + token.Text);
                        }
                        var operands = ParseList(ParseOr);
                        var count = name == "IsNullOrEmpty" ? new[] { 1 } : name == "IsNull" ? new[] { 1, 2 } : new[] { 2 };
                        if (!count.Contains(operands.Count))
                        {
                            throw Error(name + " takes " + string.Join(" or ", count) + " operands");
                        }
                        return new FunctionOperator(name, operands);
                    }
                    if (keyword == null)
                    {
                        return new OperandProperty(token.Text);
                    }
                    break;
            }
            index--;
            throw Error(token.Kind == Kind.End ? "unexpected end" : "unexpected '" + token.Text + "'");
        }

        private static object Negative(object number)
        {
            return number is int i ? -i : number is long l ? -l : number is decimal m ? -m : number is double d ? -d : number is float f ? (object)-f : null;
        }

        private void Tokenize(string text)
        {
            var c = CultureInfo.InvariantCulture;
            var i = 0;
            while (true)
            {
                while (i < text.Length && char.IsWhiteSpace(text[i]))
                {
                    i++;
                }
                var token = new Token { Position = i };
                if (i >= text.Length)
                {
                    token.Kind = Kind.End;
                    tokens.Add(token);
                    return;
                }
                var ch = text[i];
                if (ch == '[' || ch == '#')
                {
                    var close = text.IndexOf(ch == '[' ? ']' : '#', i + 1);
                    if (close < 0)
                    {
                        throw new FormatException("Criteria: unclosed " + ch + " at position " + i);
                    }
                    token.Text = text.Substring(i + 1, close - i - 1).Trim();
                    token.Kind = ch == '[' ? Kind.Property : Kind.Value;
                    if (ch == '#')
                    {
                        token.Value = DateTime.Parse(token.Text, c, DateTimeStyles.None);
                    }
                    i = close + 1;
                }
                else if (ch == '\'')
                {
                    var value = new System.Text.StringBuilder();
                    i++;
                    while (true)
                    {
                        if (i >= text.Length)
                        {
                            throw new FormatException("Criteria: unclosed string at position " + token.Position);
                        }
                        if (text[i] == '\'' && (i + 1 >= text.Length || text[i + 1] != '\''))
                        {
                            break;
                        }
                        i += text[i] == '\'' ? 2 : 1;
                        value.Append(text[i - 1]);
                    }
                    i++;
                    token.Kind = Kind.Value;
                    token.Text = value.ToString();
                    token.Value = token.Text;
                    if (i < text.Length && (text[i] == 'c' || text[i] == 'C') && token.Text.Length == 1 && (i + 1 >= text.Length || !char.IsLetterOrDigit(text[i + 1])))
                    {
                        token.Value = token.Text[0];
                        i++;
                    }
                }
                else if (char.IsDigit(ch) || (ch == '.' && i + 1 < text.Length && char.IsDigit(text[i + 1])))
                {
                    var start = i;
                    while (i < text.Length && (char.IsDigit(text[i]) || text[i] == '.'
                           || ((text[i] == 'e' || text[i] == 'E') && i + 1 < text.Length && (char.IsDigit(text[i + 1]) || text[i + 1] == '-' || text[i + 1] == '+'))
                           || ((text[i] == '-' || text[i] == '+') && (text[i - 1] == 'e' || text[i - 1] == 'E'))))
                    {
                        i++;
                    }
                    var digits = text.Substring(start, i - start);
                    var suffix = i < text.Length && char.IsLetter(text[i]) ? char.ToLowerInvariant(text[i++]) : ' ';
                    token.Kind = Kind.Value;
                    token.Text = text.Substring(start, i - start);
                    switch (suffix)
                    {
                        case 'm': token.Value = decimal.Parse(digits, NumberStyles.Float, c); break;
                        case 'f': token.Value = float.Parse(digits, NumberStyles.Float, c); break;
                        case 'd': token.Value = double.Parse(digits, NumberStyles.Float, c); break;
                        case 'l': token.Value = long.Parse(digits, NumberStyles.Integer, c); break;
                        case ' ':
                            int n;
                            long l;
                            token.Value = digits.IndexOfAny(new[] { '.', 'e', 'E' }) >= 0 ? double.Parse(digits, NumberStyles.Float, c)
                                : int.TryParse(digits, NumberStyles.Integer, c, out n) ? n
                                : long.TryParse(digits, NumberStyles.Integer, c, out l) ? l
                                : (object)decimal.Parse(digits, NumberStyles.Integer, c);
                            break;
                        default: throw new FormatException("Criteria: unknown number suffix in " + token.Text + " at position " + start);
                    }
                }
                else if (char.IsLetter(ch) || ch == '_')
                {
                    var start = i;
                    while (i < text.Length && (char.IsLetterOrDigit(text[i]) || text[i] == '_' || text[i] == '.'))
                    {
                        i++;
                    }
                    token.Kind = Kind.Word;
                    token.Text = text.Substring(start, i - start);
                }
                else if (ch == '?')
                {
                    token.Kind = Kind.Parameter;
                    token.Text = "?";
                    i++;
                }
                else
                {
                    token.Kind = Kind.Symbol;
                    token.Text = Symbols.FirstOrDefault(s => string.CompareOrdinal(text, i, s, 0, s.Length) == 0);
                    if (token.Text == null)
                    {
                        throw new FormatException("Criteria: unexpected '" + ch + "' at position " + i);
                    }
                    i += token.Text.Length;
                }
                tokens.Add(token);
            }
        }
    }
}
