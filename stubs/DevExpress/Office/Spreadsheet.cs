// Stand-in for the spreadsheet document API (DevExpress.Spreadsheet, DevExpress.Spreadsheet.Functions):
// a workbook of worksheets of cells holding values and formulas. Formulas are computed by a small
// evaluator (numbers, text, cell and range references, + - * / &, SUM/MIN/MAX/AVERAGE/ROUND/IF
// and the workbook's custom functions). .xlsx files are read and written through ClosedXML.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using DevExpress.Spreadsheet.Functions;
using X = DocumentFormat.OpenXml;

namespace DevExpress.Spreadsheet
{
    public enum DocumentFormat { Undefined, OpenXml, Xlsx = OpenXml, Xls, Csv, Text }

    public interface IWorkbook : IDisposable
    {
        WorksheetCollection Worksheets { get; }
        CustomFunctionCollection CustomFunctions { get; }
        void Calculate();
        bool LoadDocument(string fileName, DocumentFormat format);
        bool LoadDocument(Stream stream, DocumentFormat format);
        void SaveDocument(string fileName, DocumentFormat format);
        void SaveDocument(Stream stream, DocumentFormat format);
    }

    public class Workbook : IWorkbook
    {
        public Workbook() { Worksheets = new WorksheetCollection(this); Worksheets.Add("Sheet1"); }
        public WorksheetCollection Worksheets { get; }
        public CustomFunctionCollection CustomFunctions { get; } = new CustomFunctionCollection();
        internal event EventHandler DocumentLoaded, Calculated;
        /// <summary>Recomputes every formula cell.</summary>
        public void Calculate() { foreach (var ws in Worksheets) foreach (var c in ws.cells.Values.Where(c => c.Formula != null)) c.Cached = null; Calculated?.Invoke(this, EventArgs.Empty); }
        public bool LoadDocument(string fileName, DocumentFormat format) { using (var f = File.OpenRead(fileName)) return LoadDocument(f, format); }
        /// <summary>
        /// This stub ignores the format argument and always reads the stream as .xlsx through
        /// ClosedXML, whereas the library reads the format it is given, such as CSV or XLS.
        /// </summary>
        public bool LoadDocument(Stream stream, DocumentFormat format)
        {
            using (var wb = new ClosedXML.Excel.XLWorkbook(stream))
            {
                Worksheets.Clear();
                foreach (var xs in wb.Worksheets)
                {
                    var ws = Worksheets.Add(xs.Name);
                    foreach (var xc in xs.CellsUsed())
                    {
                        var c = ws.Cells[xc.Address.RowNumber - 1, xc.Address.ColumnNumber - 1];
                        if (xc.HasFormula) c.Formula = "=" + xc.FormulaA1;
                        else if (!xc.Value.IsBlank) c.Value = xc.Value.IsNumber ? CellValue.FromObject(xc.Value.GetNumber()) : xc.Value.IsBoolean ? CellValue.FromObject(xc.Value.GetBoolean()) : xc.Value.IsDateTime ? CellValue.FromObject(xc.Value.GetDateTime()) : CellValue.FromObject(xc.GetFormattedString());
                    }
                }
            }
            if (Worksheets.Count == 0) Worksheets.Add("Sheet1");
            DocumentLoaded?.Invoke(this, EventArgs.Empty);
            return true;
        }
        public void SaveDocument(string fileName, DocumentFormat format) { using (var f = File.Create(fileName)) SaveDocument(f, format); }
        /// <summary>Writes the workbook as .xlsx: a formula cell keeps its formula and the value it shows (ClosedXML writes the formula only, so the value is put in after).</summary>
        public void SaveDocument(Stream stream, DocumentFormat format)
        {
            // This stub always writes .xlsx whatever format is passed, whereas the library writes
            // the requested format.
            using (var package = new MemoryStream())
            {
                Save(package);
                using (var doc = X.Packaging.SpreadsheetDocument.Open(package, true))
                    foreach (var sheet in doc.WorkbookPart.Workbook.Descendants<X.Spreadsheet.Sheet>())
                        foreach (var xc in ((X.Packaging.WorksheetPart)doc.WorkbookPart.GetPartById(sheet.Id)).Worksheet.Descendants<X.Spreadsheet.Cell>().Where(c => c.CellFormula != null))
                        {
                            var (r, c) = Ref.Parse(xc.CellReference);
                            object v = Worksheets[sheet.Name].ValueOf(r, c).ToObject();
                            if (v is DateTime t) v = t.ToOADate();
                            if (!(v is double)) xc.DataType = v is bool ? X.Spreadsheet.CellValues.Boolean : X.Spreadsheet.CellValues.String;
                            xc.CellValue = new X.Spreadsheet.CellValue(v is double d ? d.ToString(CultureInfo.InvariantCulture) : v is bool b ? (b ? "1" : "0") : Convert.ToString(v));
                        }
                package.Position = 0;
                package.CopyTo(stream);
            }
        }
        void Save(Stream stream)
        {
            using (var wb = new ClosedXML.Excel.XLWorkbook())
            {
                foreach (var ws in Worksheets)
                {
                    var xs = wb.Worksheets.Add(ws.Name);
                    foreach (var kv in ws.cells)
                    {
                        var xc = xs.Cell(kv.Key.Item1 + 1, kv.Key.Item2 + 1);
                        if (kv.Value.Formula != null)
                            xc.FormulaA1 = kv.Value.Formula.TrimStart('=');
                        else
                        {
                            var v = ws.ValueOf(kv.Key.Item1, kv.Key.Item2);
                            if (!v.IsEmpty) xc.Value = ClosedXML.Excel.XLCellValue.FromObject(v.ToObject());
                        }
                    }
                }
                wb.SaveAs(stream);
            }
        }
        /// <summary>The workbook as text: each sheet's name, then its rows with cells separated by tabs.</summary>
        internal IEnumerable<string> ToTextLines()
        {
            foreach (var ws in Worksheets)
            {
                yield return ws.Name;
                if (ws.cells.Count == 0) continue;
                int maxR = ws.cells.Keys.Max(k => k.Item1), maxC = ws.cells.Keys.Max(k => k.Item2);
                for (int r = 0; r <= maxR; r++)
                    yield return string.Join("\t", Enumerable.Range(0, maxC + 1).Select(c => ws.ValueOf(r, c).ToString()));
            }
        }
        /// <summary>
        /// Dispose does nothing in this stub, whereas the library's workbook releases its resources
        /// here.
        /// </summary>
        public void Dispose() { }
    }

    public class WorksheetCollection : IEnumerable<Worksheet>
    {
        readonly Workbook book; readonly List<Worksheet> list = new List<Worksheet>();
        internal WorksheetCollection(Workbook book) { this.book = book; }
        public int Count => list.Count;
        public Worksheet this[int index] => list[index];
        public Worksheet this[string name] => list.FirstOrDefault(w => string.Equals(w.Name, name, StringComparison.OrdinalIgnoreCase)) ?? throw new ArgumentException("No worksheet named " + name);
        internal Worksheet Add(string name) { var w = new Worksheet(book, name); list.Add(w); return w; }
        internal void Clear() => list.Clear();
        public IEnumerator<Worksheet> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    internal class CellData { public CellValue Value = CellValue.Empty; public string Formula; public CellValue Cached; }

    public class Worksheet
    {
        internal readonly Workbook Book;
        internal readonly Dictionary<(int, int), CellData> cells = new Dictionary<(int, int), CellData>();
        internal Worksheet(Workbook book, string name) { Book = book; Name = name; Cells = new CellCollection(this); }
        public string Name { get; set; }
        public IWorkbook Workbook => Book;
        public CellCollection Cells { get; }
        public Range this[string reference] => Range(reference);
        public Range Range(string reference)
        {
            var parts = reference.Split(':');
            var (r1, c1) = Ref.Parse(parts[0]);
            var (r2, c2) = parts.Length > 1 ? Ref.Parse(parts[1]) : (r1, c1);
            return new Range(this, r1, c1, r2, c2);
        }
        /// <summary>The range from A1 to the last cell that holds something.</summary>
        public Range GetUsedRange()
        {
            if (cells.Count == 0) return new Range(this, 0, 0, 0, 0);
            return new Range(this, 0, 0, cells.Keys.Max(k => k.Item1), cells.Keys.Max(k => k.Item2));
        }
        internal CellData Data(int r, int c, bool create)
        {
            if (cells.TryGetValue((r, c), out var d) || !create) return d;
            return cells[(r, c)] = new CellData();
        }
        internal CellValue ValueOf(int r, int c)
        {
            var d = Data(r, c, false);
            if (d == null) return CellValue.Empty;
            if (d.Formula == null) return d.Value;
            if (d.Cached == null)
            {
                // In this stub the markers #CIRC! and #VALUE! are stored as plain text values,
                // whereas the library gives error values for failed formulas.
                d.Cached = CellValue.FromObject("#CIRC!");
                try { d.Cached = new Evaluator(this, d.Formula.TrimStart('=')).Run(); } catch (Exception) { d.Cached = CellValue.FromObject("#VALUE!"); }
            }
            return d.Cached;
        }
        internal void Changed() { foreach (var ws in Book.Worksheets) foreach (var c in ws.cells.Values) c.Cached = null; }
    }

    public class CellCollection
    {
        readonly Worksheet ws;
        internal CellCollection(Worksheet ws) { this.ws = ws; }
        public Cell this[int row, int column] => new Cell(ws, row, column);
        public Cell this[string reference] { get { var (r, c) = Ref.Parse(reference); return new Cell(ws, r, c); } }
    }

    /// <summary>A rectangle of cells of one worksheet.</summary>
    public class Range : IEnumerable<Cell>
    {
        internal readonly Worksheet ws; internal readonly int r1, c1, r2, c2;
        internal Range(Worksheet ws, int r1, int c1, int r2, int c2) { this.ws = ws; this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2; }
        public Worksheet Worksheet => ws;
        /// <summary>The value of the range's first cell; setting it sets every cell.</summary>
        public CellValue Value
        {
            get => ws.ValueOf(r1, c1);
            set { foreach (var c in this) { var d = ws.Data(c.RowIndex, c.ColumnIndex, true); d.Value = value ?? CellValue.Empty; d.Formula = null; } ws.Changed(); }
        }
        public void SetValue(object value) => Value = CellValue.FromObject(value);
        public string Formula
        {
            get => ws.Data(r1, c1, false)?.Formula ?? "";
            set { foreach (var c in this) { var d = ws.Data(c.RowIndex, c.ColumnIndex, true); d.Formula = string.IsNullOrEmpty(value) ? null : (value.StartsWith("=") ? value : "=" + value); } ws.Changed(); }
        }
        public string DisplayText => Value.ToString();
        public IEnumerator<Cell> GetEnumerator() { for (int r = r1; r <= r2; r++) for (int c = c1; c <= c2; c++) yield return new Cell(ws, r, c); }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Cell : Range
    {
        internal Cell(Worksheet ws, int row, int column) : base(ws, row, column, row, column) { }
        public int RowIndex => r1;
        public int ColumnIndex => c1;
    }

    /// <summary>A cell's value: empty, a number, text, a logical value or a date.</summary>
    public class CellValue
    {
        readonly object v;
        CellValue(object v) { this.v = v; }
        public static readonly CellValue Empty = new CellValue(null);
        public static CellValue FromObject(object o)
        {
            switch (o)
            {
                case null: return Empty;
                case CellValue c: return c;
                case DBNull _: return Empty;
                case string s: return new CellValue(s);
                case bool b: return new CellValue(b);
                case DateTime d: return new CellValue(d);
                case IConvertible n when !(o is char): return new CellValue(Convert.ToDouble(n, CultureInfo.InvariantCulture));
                default: return new CellValue(o.ToString());
            }
        }
        public bool IsEmpty => v == null;
        public bool IsNumeric => v is double;
        public double NumericValue => v is double d ? d : v is bool b ? (b ? 1 : 0) : v is DateTime t ? t.ToOADate() : v is string s && double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out var x) ? x : 0;
        public string TextValue => v is string s ? s : ToString();
        internal bool BooleanValue => v is bool b ? b : NumericValue != 0;
        internal object ToObject() => v;
        public override string ToString() => v == null ? "" : v is double d ? d.ToString(CultureInfo.CurrentCulture) : Convert.ToString(v, CultureInfo.CurrentCulture);
        public static implicit operator CellValue(double d) => new CellValue(d);
        public static implicit operator CellValue(string s) => FromObject(s);
        public static implicit operator CellValue(bool b) => new CellValue(b);
        public static implicit operator CellValue(DateTime d) => new CellValue(d);
    }

    internal static class Ref
    {
        public static (int, int) Parse(string a)
        {
            a = a.Trim().Replace("$", "").ToUpperInvariant();
            int i = 0, col = 0;
            while (i < a.Length && char.IsLetter(a[i])) col = col * 26 + (a[i++] - 'A' + 1);
            return (int.Parse(a.Substring(i)) - 1, col - 1);
        }
        public static string Name(int r, int c)
        {
            var s = ""; c++;
            while (c > 0) { var m = (c - 1) % 26; s = (char)('A' + m) + s; c = (c - 1) / 26; }
            return s + (r + 1);
        }
    }

    /// <summary>Evaluates one formula against a worksheet.</summary>
    internal class Evaluator
    {
        readonly Worksheet ws; readonly string t; int p;
        public Evaluator(Worksheet ws, string t) { this.ws = ws; this.t = t; }
        public CellValue Run() { var v = Compare(); return v is Range r ? ws.ValueOf(r.r1, r.c1) : (CellValue)v; }
        void Skip() { while (p < t.Length && t[p] == ' ') p++; }
        bool Eat(string s) { Skip(); if (string.Compare(t, p, s, 0, s.Length, StringComparison.Ordinal) == 0) { p += s.Length; return true; } return false; }
        static CellValue V(object o) => o is Range r ? r.ws.ValueOf(r.r1, r.c1) : (CellValue)o;
        object Compare()
        {
            var a = Concat();
            foreach (var op in new[] { "<>", "<=", ">=", "=", "<", ">" })
                if (Eat(op))
                {
                    var x = V(a); var y = V(Concat());
                    int c = x.IsNumeric || y.IsNumeric ? x.NumericValue.CompareTo(y.NumericValue) : string.Compare(x.ToString(), y.ToString(), StringComparison.OrdinalIgnoreCase);
                    return (CellValue)(op == "=" ? c == 0 : op == "<>" ? c != 0 : op == "<" ? c < 0 : op == ">" ? c > 0 : op == "<=" ? c <= 0 : c >= 0);
                }
            return a;
        }
        object Concat() { var a = Add(); while (Eat("&")) a = (CellValue)(V(a).ToString() + V(Add()).ToString()); return a; }
        object Add() { var a = Mul(); while (true) { if (Eat("+")) a = (CellValue)(V(a).NumericValue + V(Mul()).NumericValue); else if (Eat("-")) a = (CellValue)(V(a).NumericValue - V(Mul()).NumericValue); else return a; } }
        object Mul() { var a = Unary(); while (true) { if (Eat("*")) a = (CellValue)(V(a).NumericValue * V(Unary()).NumericValue); else if (Eat("/")) a = (CellValue)(V(a).NumericValue / V(Unary()).NumericValue); else return a; } }
        object Unary() { if (Eat("-")) return (CellValue)(-V(Unary()).NumericValue); if (Eat("+")) return Unary(); return Primary(); }
        object Primary()
        {
            Skip();
            if (Eat("(")) { var v = Compare(); Eat(")"); return v; }
            if (t[p] == '"') { int e = t.IndexOf('"', p + 1); var s = t.Substring(p + 1, e - p - 1); p = e + 1; return (CellValue)s; }
            int st = p;
            if (char.IsDigit(t[p]) || t[p] == '.') { while (p < t.Length && (char.IsDigit(t[p]) || t[p] == '.')) p++; return (CellValue)double.Parse(t.Substring(st, p - st), CultureInfo.InvariantCulture); }
            while (p < t.Length && (char.IsLetterOrDigit(t[p]) || t[p] == '$' || t[p] == '_' || t[p] == '.' || t[p] == '!' || t[p] == '\'')) p++;
            var name = t.Substring(st, p - st);
            if (Eat("("))
            {
                var args = new List<object>();
                if (!Eat(")")) { do args.Add(Compare()); while (Eat(",") || Eat(";")); Eat(")"); }
                return Call(name.ToUpperInvariant(), args);
            }
            if (name.Equals("TRUE", StringComparison.OrdinalIgnoreCase)) return (CellValue)true;
            if (name.Equals("FALSE", StringComparison.OrdinalIgnoreCase)) return (CellValue)false;
            var sheet = ws;
            var bang = name.LastIndexOf('!');
            if (bang >= 0) { sheet = ws.Book.Worksheets[name.Substring(0, bang).Trim('\'')]; name = name.Substring(bang + 1); }
            if (Eat(":")) { int s2 = p; while (p < t.Length && (char.IsLetterOrDigit(t[p]) || t[p] == '$')) p++; return sheet.Range(name + ":" + t.Substring(s2, p - s2)); }
            return sheet.Range(name);
        }
        static IEnumerable<CellValue> Flat(IEnumerable<object> args)
        {
            foreach (var a in args)
                if (a is Range r) { foreach (var c in r) yield return r.ws.ValueOf(c.RowIndex, c.ColumnIndex); }
                else yield return (CellValue)a;
        }
        object Call(string name, List<object> args)
        {
            // This stub knows only these built-in functions, and any other name must be a custom
            // function; the library evaluates its full worksheet function set.
            switch (name)
            {
                case "SUM": return (CellValue)Flat(args).Where(v => v.IsNumeric).Sum(v => v.NumericValue);
                case "MIN": return (CellValue)Flat(args).Where(v => v.IsNumeric).Select(v => v.NumericValue).DefaultIfEmpty(0).Min();
                case "MAX": return (CellValue)Flat(args).Where(v => v.IsNumeric).Select(v => v.NumericValue).DefaultIfEmpty(0).Max();
                case "AVERAGE": return (CellValue)Flat(args).Where(v => v.IsNumeric).Select(v => v.NumericValue).DefaultIfEmpty(0).Average();
                case "ROUND": return (CellValue)Math.Round(V(args[0]).NumericValue, args.Count > 1 ? (int)V(args[1]).NumericValue : 0, MidpointRounding.AwayFromZero);
                case "ABS": return (CellValue)Math.Abs(V(args[0]).NumericValue);
                case "IF": return V(args[0]).BooleanValue ? args[1] : (args.Count > 2 ? args[2] : (CellValue)false);
            }
            var f = ws.Book.CustomFunctions.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
            // In this stub an unknown function name gives the plain text #NAME?, whereas the
            // library gives an error value.
            if (f == null) return (CellValue)"#NAME?";
            // This stub ignores the function's Parameters and ReturnType, so a range argument is
            // always passed as a range and any other argument as a value; the library decides by
            // the declared parameter types.
            var pars = args.Select(a => a is Range r ? new ParameterValue(r) : new ParameterValue(V(a))).ToList();
            var result = f.Evaluate(pars, new EvaluationContext(ws));
            return result?.Range != null ? result.Range : result?.Value ?? CellValue.Empty;
        }
    }
}

namespace DevExpress.Spreadsheet.Functions
{
    public enum ParameterType { Value, Reference, Array, Any }
    public enum ParameterAttributes { Required, Optional, OptionalUnlimited }

    public class ParameterInfo
    {
        public ParameterInfo(ParameterType type) : this(type, ParameterAttributes.Required) { }
        public ParameterInfo(ParameterType type, ParameterAttributes attributes) { Type = type; Attributes = attributes; }
        public ParameterType Type { get; }
        public ParameterAttributes Attributes { get; }
    }

    /// <summary>An argument or result of a function: a value or a cell range.</summary>
    public class ParameterValue
    {
        internal ParameterValue(CellValue v) { Value = v ?? CellValue.Empty; }
        internal ParameterValue(Range r) { Range = r; Value = r.Value; }
        public CellValue Value { get; }
        public Range Range { get; }
        public double NumericValue => Value.NumericValue;
        public string TextValue => Value.TextValue;
        public static implicit operator ParameterValue(double d) => new ParameterValue((CellValue)d);
        public static implicit operator ParameterValue(string s) => new ParameterValue((CellValue)s);
        public static implicit operator ParameterValue(CellValue v) => new ParameterValue(v);
    }

    public class EvaluationContext
    {
        internal EvaluationContext(Worksheet sheet) { Sheet = sheet; }
        public Worksheet Sheet { get; }
    }

    public interface IFunction
    {
        string Name { get; }
        ParameterInfo[] Parameters { get; }
        ParameterType ReturnType { get; }
        bool Volatile { get; }
        ParameterValue Evaluate(IList<ParameterValue> parameters, EvaluationContext context);
        string GetName(CultureInfo culture);
    }
    public interface ICustomFunction : IFunction { }

    public class CustomFunctionCollection : IEnumerable<ICustomFunction>
    {
        readonly List<ICustomFunction> list = new List<ICustomFunction>();
        public void Add(ICustomFunction f) => list.Add(f);
        public bool Contains(string name) => list.Any(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
        public IEnumerator<ICustomFunction> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
