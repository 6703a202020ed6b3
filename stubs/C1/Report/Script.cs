// Stands in for the C1 controls (C1.C1Report): the part of the report script language that the program writes
// and its Expression/Script editor offers. Expressions: numbers, "strings", column names (bare or [bracketed]),
// the report's fields by name (Name.Value/.Text/.Picture/.Visible), variables, Page, Pages, null; the operators
// & + - * / = <> < > <= >= And Or Not and parentheses; Sum(expr) over the records and Now(). Scripts: ' comments,
// assignments to a variable or a field's Text, Value, Picture or Visible, and If ... Then / Else / End If blocks.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace C1.C1Report
{
    public partial class C1Report
    {
        partial class Renderer
        {
            readonly List<Field> _fields;  // working copies: scripts change these, not the report
            readonly Dictionary<string, object> _vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            readonly Dictionary<string, Func<DataRow, object>> _compiled = new Dictionary<string, Func<DataRow, object>>();
            object _formatted;  // the section and record last measured (its OnFormat has run)
            int _depth;
            static readonly Regex s_token = new Regex(@"\s*(""(?:[^""]|"""")*""|\[[^\]]*\]|\d+(?:\.\d+)?|[A-Za-z_][\w.]*|<>|<=|>=|\S)");
            static readonly string[][] s_levels = { new[] { "or" }, new[] { "and" }, null, new[] { "=", "<>", "<", ">", "<=", ">=" }, new[] { "&" }, new[] { "+", "-" }, new[] { "*", "/" } };
            const RegexOptions I = RegexOptions.IgnoreCase;

            /// <summary>Runs a script; a statement it can't read ends the script.</summary>
            void Exec(string script, DataRow row)
            {
                if (string.IsNullOrEmpty(script)) return;
                var outer = new Stack<bool>();
                bool on = true;
                Match m;
                try
                {
                    foreach (string raw in script.Split('\n'))
                    {
                        string line = Regex.Replace(raw, @"^((?:[^'""]|""[^""]*"")*)'.*", "$1").Trim();
                        if ((m = Regex.Match(line, @"^if\b(.+)\bthen$", I)).Success) { outer.Push(on); on = on && Truth(Compile(m.Groups[1].Value)(row)); }
                        else if (Regex.IsMatch(line, @"^else$", I)) on = !on && outer.Peek();
                        else if (Regex.IsMatch(line, @"^end\s*if$", I)) on = outer.Pop();
                        else if (on && (m = Regex.Match(line, @"^([\w.]+)\s*=(.+)$")).Success) Assign(m.Groups[1].Value, Compile(m.Groups[2].Value)(row));
                    }
                }
                catch (Exception) { }
            }

            void Assign(string target, object v)
            {
                int dot = target.LastIndexOf('.');
                Field f = dot > 0 ? FieldNamed(target.Substring(0, dot)) : null;
                if (f == null) { _vars[target] = v; return; }
                switch (target.Substring(dot + 1).ToLowerInvariant())
                {
                    case "picture": f.Picture = v; break;
                    case "visible": f.Visible = Truth(v); break;
                    case "value": f.Calculated = false; f.Text = FormatValue(v, null); break;
                    case "text": f.Text = FormatValue(v, null); break;
                }
            }

            Field FieldNamed(string name) { return _fields.Find(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)); }

            /// <summary>The expression as a function of the record; throws FormatException where it can't be read.</summary>
            Func<DataRow, object> Compile(string expr)
            {
                if (_compiled.TryGetValue(expr, out Func<DataRow, object> fn)) return fn;
                List<string> t = s_token.Matches(expr).Cast<Match>().Select(x => x.Groups[1].Value).ToList();
                int p = 0;
                fn = Parse(t, ref p, 0);
                if (p < t.Count) throw new FormatException(expr);
                return _compiled[expr] = fn;
            }

            Func<DataRow, object> Parse(List<string> t, ref int p, int level)
            {
                if (level == s_levels.Length) return Operand(t, ref p);
                if (s_levels[level] == null)
                {
                    if (!t[p].Equals("not", StringComparison.OrdinalIgnoreCase)) return Parse(t, ref p, level + 1);
                    p++;
                    Func<DataRow, object> a = Parse(t, ref p, level);
                    return r => !Truth(a(r));
                }
                Func<DataRow, object> left = Parse(t, ref p, level + 1);
                while (p < t.Count && s_levels[level].Contains(t[p].ToLowerInvariant()))
                {
                    string op = t[p++].ToLowerInvariant();
                    Func<DataRow, object> l = left, right = Parse(t, ref p, level + 1);
                    left = r => Binary(op, l(r), right(r));
                }
                return left;
            }

            Func<DataRow, object> Operand(List<string> t, ref int p)
            {
                string k = t[p++];
                if (k == "-") { Func<DataRow, object> a = Operand(t, ref p); return r => -Num(a(r)); }
                if (k[0] == '"') { string s = k.Substring(1, k.Length - 2).Replace("\"\"", "\""); return r => s; }
                if (char.IsDigit(k[0])) { double d = double.Parse(k, CultureInfo.InvariantCulture); return r => d; }
                if (k != "(" && !char.IsLetter(k[0]) && k[0] != '_' && k[0] != '[') throw new FormatException(k);
                if (k.Equals("null", StringComparison.OrdinalIgnoreCase)) return r => null;
                if (k != "(" && (p >= t.Count || t[p] != "(")) return r => Name(k, r);
                Func<DataRow, object> e = k == "(" || t[++p] != ")" ? Parse(t, ref p, 0) : null;
                if (t[p++] != ")") throw new FormatException(")");
                if (k == "(") return e;
                if (k.Equals("now", StringComparison.OrdinalIgnoreCase) && e == null) return r => DateTime.Now;
                // Only Sum and Now are known as functions here; any other, such as IIf or Format,
                // which C1Report's VBScript expressions accept, throws, and Evaluate then shows
                // the field's expression as written.
                if (!k.Equals("sum", StringComparison.OrdinalIgnoreCase) || e == null) throw new FormatException(k);
                return r => _data.Rows.Cast<DataRow>().Sum(x => Num(e(x)));
            }

            /// <summary>A column of the record, Page/Pages, a variable, or a field (Name or Name.Property); else null.</summary>
            object Name(string k, DataRow row)
            {
                string col = Column(k), n = k.Trim('[', ']');
                if (col != null) return row?[col];
                if (n.Equals("Page", StringComparison.OrdinalIgnoreCase)) return PageToken;
                if (n.Equals("Pages", StringComparison.OrdinalIgnoreCase)) return PagesToken;
                if (_vars.TryGetValue(n, out object v)) return v;
                int dot = n.LastIndexOf('.');
                Field f = FieldNamed(dot > 0 ? n.Substring(0, dot) : n);
                if (f == null) return null;
                switch (dot > 0 ? n.Substring(dot + 1).ToLowerInvariant() : "value")
                {
                    case "picture": return f.Picture;
                    case "visible": return f.Visible;
                    case "text": return f.Text;
                }
                if (!f.Calculated || _depth > 9) return f.Text;
                _depth++;
                try { return Compile(f.Text.Trim())(row); }
                finally { _depth--; }
            }

            static object Binary(string op, object a, object b)
            {
                if (op == "&") return FormatValue(a, null) + FormatValue(b, null);
                if (op == "and") return Truth(a) && Truth(b);
                if (op == "or") return Truth(a) || Truth(b);
                bool num = IsNum(a, out double x) & IsNum(b, out double y);
                if (op == "+" && !num) return FormatValue(a, null) + FormatValue(b, null);
                switch (op)
                {
                    case "+": return x + y;
                    case "-": return Num(a) - Num(b);
                    case "*": return Num(a) * Num(b);
                    case "/": return Num(a) / Num(b);
                }
                int c = num ? x.CompareTo(y) : string.Compare(FormatValue(a, null), FormatValue(b, null), StringComparison.Ordinal);
                return op == "=" ? c == 0 : op == "<>" ? c != 0 : op == "<" ? c < 0 : op == ">" ? c > 0 : op == "<=" ? c <= 0 : c >= 0;
            }

            /// <summary>A number, or an empty value (0).</summary>
            static bool IsNum(object v, out double d)
            {
                d = 0;
                return v == null || v is DBNull || double.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, out d);
            }

            static double Num(object v) { return IsNum(v, out double d) ? d : throw new FormatException("not a number"); }
            static bool Truth(object v) { return v is bool b ? b : Num(v) != 0; }
        }
    }
}
