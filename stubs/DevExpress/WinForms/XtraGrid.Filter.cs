// Stand-in for DevExpress XtraGrid/XtraTreeList (WinForms): the evaluator of filter strings ([Field] = 'x', <>, <, >, Like, In, Between,
// Is Null, And/Or/Not, Contains/StartsWith/EndsWith) that ActiveFilterString and column filters use.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace DevExpress.XtraGrid
{
    /// <summary>Parses a DevExpress criteria string once and evaluates it against rows (field name -> value).</summary>
    internal sealed partial class FilterCriteria
    {
        private readonly List<string> toks = new List<string>();
        private int pos;
        private readonly Func<Func<string, object>, object> root;

        private FilterCriteria(string text)
        {
            foreach (Match m in Regex.Matches(text, @"\s*(\[[^\]]*\]|'(?:[^']|'')*'|#[^#]*#|\d+(?:\.\d+)?[mMdDfF]?|<>|<=|>=|!=|==|[=<>(),?]|\w+)"))
                toks.Add(m.Groups[1].Value);
            root = Or();
        }

        /// <summary>Null for an empty filter.</summary>
        public static FilterCriteria Parse(string text) => string.IsNullOrWhiteSpace(text) ? null : new FilterCriteria(text);

        public bool Fit(Func<string, object> row) => Truth(root(row));

        private string Peek => pos < toks.Count ? toks[pos] : null;
        private bool Take(string t) { if (Peek != null && string.Equals(Peek, t, StringComparison.OrdinalIgnoreCase)) { pos++; return true; } return false; }

        private Func<Func<string, object>, object> Or()
        {
            var l = And();
            while (Take("Or") || Take("||")) { var a = l; var b = And(); l = r => Truth(a(r)) || Truth(b(r)); }
            return l;
        }
        private Func<Func<string, object>, object> And()
        {
            var l = Not();
            while (Take("And") || Take("&&")) { var a = l; var b = Not(); l = r => Truth(a(r)) && Truth(b(r)); }
            return l;
        }
        private Func<Func<string, object>, object> Not()
        {
            if (Take("Not") || Take("!")) { var a = Not(); return r => !Truth(a(r)); }
            return Compare();
        }
        private Func<Func<string, object>, object> Compare()
        {
            var l = Operand();
            if (Take("Is"))
            {
                bool neg = Take("Not"); Take("Null");
                return r => IsNull(l(r)) != neg;
            }
            bool notOp = Take("Not");
            if (Take("Like")) { var p = Operand(); return r => LikeMatch(l(r), p(r)) != notOp; }
            if (Take("In"))
            {
                var items = Args();
                return r => { var v = l(r); return items.Any(i => Cmp(v, i(r)) == 0) != notOp; };
            }
            if (Take("Between"))
            {
                var items = Args();
                return r => { var v = l(r); return (Cmp(v, items[0](r)) >= 0 && Cmp(v, items[1](r)) <= 0) != notOp; };
            }
            string op = Peek;
            if (op == "=" || op == "==" || op == "<>" || op == "!=" || op == "<" || op == ">" || op == "<=" || op == ">=")
            {
                pos++;
                var b = Operand();
                return r =>
                {
                    object x = l(r), y = b(r);
                    if (IsNull(x) || IsNull(y)) return (op == "<>" || op == "!=") ? IsNull(x) != IsNull(y) : (op.Contains("=") && IsNull(x) && IsNull(y));
                    int c = Cmp(x, y);
                    switch (op) { case "<": return c < 0; case ">": return c > 0; case "<=": return c <= 0; case ">=": return c >= 0; case "<>": case "!=": return c != 0; default: return c == 0; }
                };
            }
            return l;
        }
        private List<Func<Func<string, object>, object>> Args()
        {
            var list = new List<Func<Func<string, object>, object>>();
            Take("(");
            if (Take(")")) return list;
            do list.Add(Or()); while (Take(","));
            Take(")");
            return list;
        }
        private Func<Func<string, object>, object> Operand()
        {
            string t = Peek; pos++;
            if (t == null) return r => null;
            if (t == "(") { var e = Or(); Take(")"); return e; }
            if (t.StartsWith("[")) { string f = t.Substring(1, t.Length - 2); return r => r(f); }
            if (t.StartsWith("'")) { string s = t.Substring(1, t.Length - 2).Replace("''", "'"); return r => s; }
            if (t.StartsWith("#")) { var d = DateTime.Parse(t.Trim('#'), CultureInfo.InvariantCulture); return r => d; }
            // Every numeric literal becomes a decimal, whatever its suffix. DevExpress gives it a
            // type from its form and suffix: an integer is an Int32, a fraction is a Double unless
            // it has a suffix.
            if (char.IsDigit(t[0])) { var n = decimal.Parse(t.TrimEnd('m', 'M', 'd', 'D', 'f', 'F'), CultureInfo.InvariantCulture); return r => n; }
            if (t.Equals("True", StringComparison.OrdinalIgnoreCase)) return r => true;
            if (t.Equals("False", StringComparison.OrdinalIgnoreCase)) return r => false;
            if (t.Equals("Null", StringComparison.OrdinalIgnoreCase)) return r => null;
            if (t == "-") { var a = Operand(); return r => -Convert.ToDecimal(a(r)); }
            if (Peek == "(")
            {
                var args = Args();
                string fn = t.ToLowerInvariant();
                return r =>
                {
                    var v = args.Select(a => a(r)).ToArray();
                    string s0 = v.Length > 0 ? Text(v[0]) : "", s1 = v.Length > 1 ? Text(v[1]) : "";
                    switch (fn)
                    {
                        case "contains": return s0.IndexOf(s1, StringComparison.OrdinalIgnoreCase) >= 0;
                        case "startswith": return s0.StartsWith(s1, StringComparison.OrdinalIgnoreCase);
                        case "endswith": return s0.EndsWith(s1, StringComparison.OrdinalIgnoreCase);
                        case "isnullorempty": return s0.Length == 0;
                        case "upper": return s0.ToUpperInvariant();
                        case "lower": return s0.ToLowerInvariant();
                        case "trim": return s0.Trim();
                        case "len": return s0.Length;
                        case "tostr": return s0;
                        // Only the first condition, the value and the fallback are read.
                        // DevExpress Iif also takes further condition–value pairs, and this stub
                        // ignores them.
                        case "iif": return Truth(v[0]) ? v[1] : v[2];
                        // Any other function name gives the first argument's text with its accents
                        // stripped. DevExpress would call the custom function registered under
                        // that name.
                        default: return v.Length > 0 ? Plain(s0) : null; // custom functions (e.g. accent folding) compare on plain text
                    }
                };
            }
            return r => r(t); // bare field name
        }

        private static bool IsNull(object v) => v == null || v is DBNull;
        private static bool Truth(object v) => v is bool b ? b : !IsNull(v) && !(v is string s && s.Length == 0);
        internal static string Text(object v) => IsNull(v) ? "" : Convert.ToString(v, CultureInfo.CurrentCulture);

        private static string Plain(string s)
        {
            var sb = new StringBuilder();
            foreach (char c in s.Normalize(NormalizationForm.FormD))
                if (CharUnicodeInfo.GetUnicodeCategory(c) != UnicodeCategory.NonSpacingMark) sb.Append(c);
            return sb.ToString().Normalize(NormalizationForm.FormC);
        }

        private static bool LikeMatch(object v, object pattern)
        {
            string p = "^" + Regex.Escape(Text(pattern)).Replace("%", ".*").Replace("_", ".") + "$";
            return Regex.IsMatch(Text(v), p, RegexOptions.IgnoreCase | RegexOptions.Singleline);
        }

        /// <summary>Compares two values: numbers as numbers, dates as dates, anything else as text (case-insensitive).</summary>
        internal static int Cmp(object x, object y)
        {
            if (IsNull(x) || IsNull(y)) return IsNull(x) ? (IsNull(y) ? 0 : -1) : 1;
            if (IsNumber(x) || IsNumber(y))
                if (decimal.TryParse(Convert.ToString(x, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, out var a)
                    && decimal.TryParse(Convert.ToString(y, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, out var b))
                    return a.CompareTo(b);
            if (x is DateTime dx) { if (y is DateTime dy || DateTime.TryParse(Text(y), out dy)) return dx.CompareTo(dy); }
            if (y is DateTime dy2) { if (DateTime.TryParse(Text(x), out var dx2)) return dx2.CompareTo(dy2); }
            if (x is bool bx && y is bool by) return bx.CompareTo(by);
            if (x is IComparable cx && x.GetType() == y.GetType()) return x is string ? string.Compare((string)x, (string)y, StringComparison.CurrentCultureIgnoreCase) : cx.CompareTo(y);
            return string.Compare(Text(x), Text(y), StringComparison.CurrentCultureIgnoreCase);
        }

        private static bool IsNumber(object v) => v is int || v is long || v is short || v is byte || v is decimal || v is double || v is float || v is uint || v is ulong || v is ushort || v is sbyte;
    }

    /// <summary>Reads a data source as a list and its fields (Mono lacks ListBindingHelper.GetListItemProperties).</summary>
    internal static partial class BindingData
    {
        public static System.Collections.IList GetList(object dataSource, string dataMember)
        {
            if (dataSource is System.Data.DataSet ds)
            {
                // If no DataMember is given, this stub uses the first table's view.
                // ListBindingHelper.GetList on a DataSet with an empty member gives the set's
                // DataViewManager.
                var t = !string.IsNullOrEmpty(dataMember) && ds.Tables.Contains(dataMember) ? ds.Tables[dataMember] : ds.Tables.Count > 0 ? ds.Tables[0] : null;
                return t?.DefaultView;
            }
            if (dataSource is System.ComponentModel.IListSource ls) return ls.GetList();
            if (dataSource is System.Collections.IList l) return l;
            // A non-list enumerable is copied into a new List, so items added to the source later
            // do not appear. ListBindingHelper.GetList hands such a source back as it is.
            if (dataSource is System.Collections.IEnumerable e) return e.Cast<object>().ToList();
            return dataSource == null ? null : new System.Collections.ArrayList { dataSource };
        }

        public static System.ComponentModel.PropertyDescriptorCollection GetProperties(System.Collections.IList list)
        {
            if (list == null) return null;
            if (list is System.ComponentModel.ITypedList tl) return tl.GetItemProperties(null);
            var itemType = list.GetType().GetInterfaces().Concat(new[] { list.GetType() })
                .Where(i => i.IsGenericType && (i.GetGenericTypeDefinition() == typeof(IList<>) || i.GetGenericTypeDefinition() == typeof(IEnumerable<>)))
                .Select(i => i.GetGenericArguments()[0]).FirstOrDefault(t => t != typeof(object));
            if (itemType == null && list.Count > 0 && list[0] != null) itemType = list[0].GetType();
            return itemType == null ? new System.ComponentModel.PropertyDescriptorCollection(new System.ComponentModel.PropertyDescriptor[0]) : System.ComponentModel.TypeDescriptor.GetProperties(itemType);
        }
    }
}
