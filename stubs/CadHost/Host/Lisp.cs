// Stand-in for the CAD host program: reads lisp calls typed on its command line and prints lisp values.
// Only what the host needs: strings, numbers, nil/T, symbols (unbound: nil), lists and quoted lists.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace CadHost
{
    internal sealed class Symbol
    {
        public Symbol(string name) { Name = name; }
        public string Name { get; }
        public override string ToString() => Name;
    }

    internal static class Lisp
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        /// <summary>Parses one expression; lists become List&lt;object&gt;, nil becomes null, T becomes true.</summary>
        public static object Parse(string text)
        {
            int pos = 0;
            object v = Read(text, ref pos);
            SkipSpace(text, ref pos);
            if (pos < text.Length) throw new FormatException("extra text after expression: " + text.Substring(pos));
            return v;
        }

        static void SkipSpace(string s, ref int p) { while (p < s.Length && char.IsWhiteSpace(s[p])) p++; }

        static object Read(string s, ref int p)
        {
            SkipSpace(s, ref p);
            if (p >= s.Length) throw new FormatException("malformed list on input");
            char c = s[p];
            if (c == '\'') { p++; return Read(s, ref p); }
            // Nested lists are only read as data and never evaluated, and a leading quote is
            // simply dropped, unlike AutoLISP, which evaluates a nested call: (f (+ 1 2)) passes
            // the list (nil 1 2) here, where AutoLISP would pass 3.
            if (c == '(')
            {
                p++;
                var list = new List<object>();
                while (true)
                {
                    SkipSpace(s, ref p);
                    if (p >= s.Length) throw new FormatException("malformed list on input");
                    if (s[p] == ')') { p++; return list.Count == 0 ? null : list; }
                    list.Add(Read(s, ref p));
                }
            }
            if (c == ')') throw new FormatException("extra right paren on input");
            if (c == '"')
            {
                var sb = new StringBuilder();
                for (p++; p < s.Length && s[p] != '"'; p++)
                {
                    if (s[p] == '\\' && p + 1 < s.Length)
                    {
                        char e = s[++p];
                        sb.Append(e == 'n' ? '\n' : e == 't' ? '\t' : e);
                    }
                    else sb.Append(s[p]);
                }
                if (p >= s.Length) throw new FormatException("unterminated string");
                p++;
                return sb.ToString();
            }
            int start = p;
            while (p < s.Length && !char.IsWhiteSpace(s[p]) && s[p] != '(' && s[p] != ')') p++;
            string atom = s.Substring(start, p - start);
            if (long.TryParse(atom, NumberStyles.Integer, Inv, out long n)) return n;
            if (double.TryParse(atom, NumberStyles.Float, Inv, out double d)) return d;
            if (atom.Equals("nil", StringComparison.OrdinalIgnoreCase)) return null;
            if (atom.Equals("T", StringComparison.OrdinalIgnoreCase)) return true;
            return new Symbol(atom);
        }

        /// <summary>The arguments of a call as a ResultBuffer; null when there are none.</summary>
        public static ResultBuffer ToResultBuffer(IEnumerable<object> args)
        {
            var rb = new ResultBuffer();
            foreach (object a in args) AddValue(rb, a);
            return rb.AsArray().Length == 0 ? null : rb;
        }

        static void AddValue(ResultBuffer rb, object v)
        {
            switch (v)
            {
                case null: case Symbol _: rb.Add(new TypedValue((int)LispDataType.Nil)); break;
                case true: rb.Add(new TypedValue((int)LispDataType.T_atom)); break;
                case string s: rb.Add(new TypedValue((int)LispDataType.Text, s)); break;
                case long n when n >= short.MinValue && n <= short.MaxValue: rb.Add(new TypedValue((int)LispDataType.Int16, (short)n)); break;
                // An integer literal beyond the 32-bit range keeps only its low 32 bits here,
                // unlike AutoLISP, which reads such a literal as a real.
                case long n: rb.Add(new TypedValue((int)LispDataType.Int32, (int)n)); break;
                case double d: rb.Add(new TypedValue((int)LispDataType.Double, d)); break;
                case List<object> list:
                    rb.Add(new TypedValue((int)LispDataType.ListBegin));
                    foreach (object x in list) AddValue(rb, x);
                    rb.Add(new TypedValue((int)LispDataType.ListEnd));
                    break;
            }
        }

        /// <summary>Prints what a lisp function returned: a ResultBuffer, a TypedValue, a plain value or nothing.</summary>
        public static string Print(object result)
        {
            if (result is ResultBuffer rb)
            {
                var stack = new Stack<List<object>>();
                var top = new List<object>();
                foreach (TypedValue tv in rb)
                {
                    if (tv.TypeCode == (short)LispDataType.ListBegin) { stack.Push(top); top = new List<object>(); }
                    else if (tv.TypeCode == (short)LispDataType.ListEnd && stack.Count > 0) { var done = top; top = stack.Pop(); top.Add(done); }
                    else top.Add(FromTyped(tv));
                }
                return top.Count == 1 ? Format(top[0]) : Format(top.Count == 0 ? null : top);
            }
            if (result is TypedValue t) return Format(FromTyped(t));
            return Format(result);
        }

        static object FromTyped(TypedValue tv)
        {
            if (tv.TypeCode == (short)LispDataType.Nil) return null;
            if (tv.TypeCode == (short)LispDataType.T_atom) return true;
            return tv.Value;
        }

        static string Format(object v)
        {
            switch (v)
            {
                case null: return "nil";
                case bool b: return b ? "T" : "nil";
                case string s: return "\"" + s.Replace("\\", "\\\\").Replace("\"", "\\\"").Replace("\n", "\\n") + "\"";
                case double d: return d.ToString("0.0#####", Inv);
                case List<object> l: return l.Count == 0 ? "nil" : "(" + string.Join(" ", l.Select(Format)) + ")";
                default: return Convert.ToString(v, Inv);
            }
        }
    }
}
