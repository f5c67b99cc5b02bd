// Stand-in for FarPoint Spread for Windows Forms (FarPoint.Win.Spread): a grid control holding
// sheets of cells (text, value, formula, style). Save/Open use a plain XML file of the cells (with
// their tags, back colours and locks, the headers' cells, the spans, the hidden rows and columns and their sizes); OpenExcel/SaveExcel read and write
// .xlsx through ClosedXML.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using FarPoint.Win.Spread.Model;

namespace FarPoint.Win.Spread
{
    /// <summary>
    /// Imitates a spreadsheet grid control. Each sheet keeps its cells in dictionaries keyed by row
    /// and column, and a cell's entry is created the first time a property is written through a
    /// Cell wrapper. The control lays out the shown header and data rows and columns, then uses
    /// that layout both to paint and to turn a mouse press into the active cell. A small recursive
    /// parser evaluates formulas each time a value is read. PrintSheet writes nothing but cell
    /// texts to a one-font PDF.
    /// </summary>
    public enum CellHorizontalAlignment { General, Left, Center, Right }
    public enum CellVerticalAlignment { General, Top, Center, Bottom }
    public enum GridLineType { None, Flat, Raised, Lowered }
    public enum NonEmptyItemFlag { Data = 1, Style = 2, Tag = 4, Formula = 8 }

    public class GridLine
    {
        public GridLine(GridLineType type) : this(type, Color.LightGray) { }
        public GridLine(GridLineType type, Color color) { Type = type; Color = color; }
        public GridLineType Type { get; }
        public Color Color { get; }
    }

    public class PrintInfo
    {
        public bool ShowGrid { get; set; } = true;
        public bool UseMax { get; set; }
        public bool ShowPrintDialog { get; set; }
        public bool Preview { get; set; }
        public bool PrintToPdf { get; set; }
        public string PdfFileName { get; set; }
    }

    public class CellClickEventArgs : EventArgs
    {
        public CellClickEventArgs(SheetView view, int row, int column, MouseButtons button) { View = view; Row = row; Column = column; Button = button; }
        public SheetView View { get; }
        public int Row { get; }
        public int Column { get; }
        public MouseButtons Button { get; }
    }

    /// <summary>One cell of a sheet (or of its row/column header).</summary>
    public class Cell
    {
        readonly CellArea area; readonly int row, col;
        internal Cell(CellArea area, int row, int col) { this.area = area; this.row = row; this.col = col; }
        CellData D => area.Data(row, col, true);
        CellData R => area.Data(row, col, false);
        public object Value
        {
            get => R?.Formula != null ? area.Sheet.Evaluate(R.Formula) : R?.Value;
            set { D.Value = value; D.Formula = null; area.Sheet.Owner?.Invalidate(); }
        }
        public string Text
        {
            // The text is Convert.ToString of the value, and the cell type (such as
            // NumberCellType's DecimalPlaces) is not applied. Spread's Text gives the value
            // formatted by the cell type.
            get { var v = Value; return v == null ? "" : Convert.ToString(v); }
            // The string itself is stored as the value without being parsed, whereas Spread
            // converts the text through the cell type.
            set { D.Value = value; D.Formula = null; area.Sheet.Owner?.Invalidate(); }
        }
        public string Formula { get => R?.Formula ?? ""; set { D.Formula = string.IsNullOrEmpty(value) ? null : value.TrimStart('='); area.Sheet.Owner?.Invalidate(); } }
        public void ResetText() { D.Value = null; D.Formula = null; }
        public Font Font { get => R?.Font ?? area.Sheet.DefaultFont; set => D.Font = value; }
        public Color ForeColor { get => R?.ForeColor ?? Color.Black; set => D.ForeColor = value; }
        public Color BackColor { get => R?.BackColor ?? Color.Empty; set => D.BackColor = value; }
        public CellHorizontalAlignment HorizontalAlignment { get => R?.HAlign ?? CellHorizontalAlignment.General; set => D.HAlign = value; }
        public CellVerticalAlignment VerticalAlignment { get => R?.VAlign ?? CellVerticalAlignment.General; set => D.VAlign = value; }
        public bool Locked { get => R?.Locked ?? false; set => D.Locked = value; }
        public bool TabStop { get => R?.TabStop ?? true; set => D.TabStop = value; }
        public CellType.ICellType CellType { get => R?.CellType; set => D.CellType = value; }
        public object Tag { get => R?.Tag; set => D.Tag = value; }
        public Column Column => area.Columns[col];
        public Row Row => area.Rows[row];
        /// <summary>The cell's A1 reference, which callers join into formulas ("B1-A1").</summary>
        public override string ToString()
        {
            string letters = "";
            for (int c = col + 1; c > 0; c = (c - 1) / 26) letters = (char)('A' + (c - 1) % 26) + letters;
            return letters + (row + 1);
        }
    }

    internal class CellData
    {
        public object Value; public string Formula; public Font Font; public Color? ForeColor, BackColor;
        public CellHorizontalAlignment? HAlign; public CellVerticalAlignment? VAlign; public bool? Locked, TabStop;
        public CellType.ICellType CellType; public object Tag;
    }

    public class Column
    {
        public float Width { get; set; } = 60;
        public bool Visible { get; set; } = true;
        public bool Resizable { get; set; } = true;
        public bool AllowAutoFilter { get; set; }
    }
    public class Row
    {
        public float Height { get; set; } = 20;
        public bool Visible { get; set; } = true;
    }

    /// <summary>A block of cells: the sheet's data area, or its row/column header.</summary>
    public class CellArea
    {
        internal readonly SheetView Sheet;
        internal readonly Dictionary<(int, int), CellData> cells = new Dictionary<(int, int), CellData>();
        internal readonly List<CellRange> Spans = new List<CellRange>();
        internal CellArea(SheetView sheet, Columns columns = null, Rows rows = null)
        { Sheet = sheet; Cells = new Cells(this); Columns = columns ?? new Columns(() => ColumnCount); Rows = rows ?? new Rows(() => RowCount); }
        internal CellData Data(int r, int c, bool create)
        {
            if (cells.TryGetValue((r, c), out var d) || !create) return d;
            return cells[(r, c)] = new CellData();
        }
        public Cells Cells { get; }
        public Columns Columns { get; }
        public Rows Rows { get; }
        public int RowCount { get; set; } = 1;
        public int ColumnCount { get; set; } = 1;
        public bool Visible { get; set; } = true;
    }
    public class Cells
    {
        readonly CellArea area;
        internal Cells(CellArea area) { this.area = area; }
        public Cell this[int row, int column] => new Cell(area, row, column);
        /// <summary>A cell by its A1 address.</summary>
        public Cell this[string address] { get { var (r, c) = SheetView.ParseA1(address); return new Cell(area, r, c); } }
    }
    public class Columns
    {
        readonly Dictionary<int, Column> items = new Dictionary<int, Column>();
        readonly Func<int> count;
        internal Columns(Func<int> count) { this.count = count; }
        public int Count => count();
        public Column Default { get; } = new Column();
        public Column this[int index] => items.TryGetValue(index, out var c) ? c : items[index] = new Column();
        internal IEnumerable<int> Hidden => items.Where(kv => !kv.Value.Visible).Select(kv => kv.Key);
        internal string Sizes => string.Join(" ", items.Select(kv => kv.Key + ":" + kv.Value.Width.ToString(System.Globalization.CultureInfo.InvariantCulture)));
    }
    public class Rows
    {
        readonly Dictionary<int, Row> items = new Dictionary<int, Row>();
        readonly Func<int> count;
        internal Rows(Func<int> count) { this.count = count; }
        public int Count => count();
        public Row Default { get; } = new Row();
        public Row this[int index] => items.TryGetValue(index, out var r) ? r : items[index] = new Row();
        internal IEnumerable<int> Hidden => items.Where(kv => !kv.Value.Visible).Select(kv => kv.Key);
        internal string Sizes => string.Join(" ", items.Select(kv => kv.Key + ":" + kv.Value.Height.ToString(System.Globalization.CultureInfo.InvariantCulture)));
    }
    /// <summary>The column header: its own rows of cells over the sheet's columns.</summary>
    public class ColumnHeader : CellArea { internal ColumnHeader(SheetView s) : base(s, s.Area.Columns) { } }
    /// <summary>The row header: its own columns of cells beside the sheet's rows.</summary>
    public class RowHeader : CellArea { internal RowHeader(SheetView s) : base(s, null, s.Area.Rows) { } }

    /// <summary>One sheet: cells, spans, selections, header areas.</summary>
    public class SheetView : System.ComponentModel.ISupportInitialize
    {
        internal CellArea Area;
        /// <summary>The spread that shows the sheet, repainted when a cell changes.</summary>
        internal Control Owner;
        public SheetView() { Reset(); }
        public SheetView(string name) : this() { SheetName = name; }
        public void Reset()
        {
            Area = new CellArea(this) { RowCount = 500, ColumnCount = 26 };
            ColumnHeader = new ColumnHeader(this); RowHeader = new RowHeader(this);
        }
        internal Font DefaultFont => SystemFonts.DefaultFont;
        public string SheetName { get; set; } = "Sheet1";
        public ReferenceStyle ReferenceStyle { get; set; } = ReferenceStyle.A1;
        public int RowCount { get => Area.RowCount; set => Area.RowCount = value; }
        public int ColumnCount { get => Area.ColumnCount; set => Area.ColumnCount = value; }
        public Cells Cells => Area.Cells;
        public Columns Columns => Area.Columns;
        public Rows Rows => Area.Rows;
        public ColumnHeader ColumnHeader { get; private set; }
        public RowHeader RowHeader { get; private set; }
        public GridLine HorizontalGridLine { get; set; } = new GridLine(GridLineType.Flat);
        public GridLine VerticalGridLine { get; set; } = new GridLine(GridLineType.Flat);
        public PrintInfo PrintInfo { get; set; } = new PrintInfo();
        public int ActiveRowIndex { get; set; }
        public int ActiveColumnIndex { get; set; }
        public void AddSpanCell(int row, int column, int rowCount, int columnCount) => Area.Spans.Add(new CellRange(row, column, rowCount, columnCount));
        public void AddColumnHeaderSpanCell(int row, int column, int rowCount, int columnCount) => ColumnHeader.Spans.Add(new CellRange(row, column, rowCount, columnCount));
        public void AddRowHeaderSpanCell(int row, int column, int rowCount, int columnCount) => RowHeader.Spans.Add(new CellRange(row, column, rowCount, columnCount));
        /// <summary>The selected ranges: the active cell.</summary>
        public CellRange[] GetSelections() => new[] { new CellRange(ActiveRowIndex, ActiveColumnIndex, 1, 1) };
        /// <summary>
        /// The flags are not read here. A cell counts when it has a value or a formula, whatever
        /// flags are passed, whereas Spread decides which kinds of content count by the flags.
        /// </summary>
        public int GetLastNonEmptyRow(NonEmptyItemFlag flags) => Area.cells.Where(kv => kv.Value.Value != null || kv.Value.Formula != null).Select(kv => kv.Key.Item1).DefaultIfEmpty(-1).Max();
        public int GetLastNonEmptyColumn(NonEmptyItemFlag flags) => Area.cells.Where(kv => kv.Value.Value != null || kv.Value.Formula != null).Select(kv => kv.Key.Item2).DefaultIfEmpty(-1).Max();
        public void BeginInit() { }
        public void EndInit() { }

        internal static (int, int) ParseA1(string a)
        {
            a = a.Trim().Replace("$", "").ToUpperInvariant();
            int i = 0, col = 0;
            while (i < a.Length && char.IsLetter(a[i])) col = col * 26 + (a[i++] - 'A' + 1);
            return (int.Parse(a.Substring(i)) - 1, col - 1);
        }

        /// <summary>Evaluates a formula: a number, a cell reference, SUM over a range, or + - * / of those.</summary>
        internal object Evaluate(string formula)
        {
            try { return new FormulaParser(this, formula).Parse(); } catch { return "#VALUE!"; }
        }

        class FormulaParser
        {
            readonly SheetView s; readonly string t; int p;
            public FormulaParser(SheetView s, string t) { this.s = s; this.t = t.Replace(" ", ""); }
            public object Parse() { var v = Expr(); return v; }
            double Expr() { var v = Term(); while (p < t.Length && (t[p] == '+' || t[p] == '-')) { var op = t[p++]; var r = Term(); v = op == '+' ? v + r : v - r; } return v; }
            double Term() { var v = Factor(); while (p < t.Length && (t[p] == '*' || t[p] == '/')) { var op = t[p++]; var r = Factor(); v = op == '*' ? v * r : v / r; } return v; }
            double Factor()
            {
                if (t[p] == '-') { p++; return -Factor(); }
                if (t[p] == '(') { p++; var v = Expr(); p++; return v; }
                int st = p;
                if (char.IsDigit(t[p]) || t[p] == '.') { while (p < t.Length && (char.IsDigit(t[p]) || t[p] == '.')) p++; return double.Parse(t.Substring(st, p - st), System.Globalization.CultureInfo.InvariantCulture); }
                while (p < t.Length && (char.IsLetterOrDigit(t[p]) || t[p] == '$')) p++;
                var name = t.Substring(st, p - st).ToUpperInvariant();
                // Any function name other than AVERAGE adds up its arguments here, so MAX(A1:A3)
                // gives the sum of the three cells. Spread evaluates each built-in function by its
                // own rule.
                if (p < t.Length && t[p] == '(')
                {
                    p++; double sum = 0; int n = 0;
                    while (t[p] != ')') { foreach (var v in RangeOrExpr()) { sum += v; n++; } if (t[p] == ',' || t[p] == ';') p++; }
                    p++;
                    return name == "AVERAGE" ? (n == 0 ? 0 : sum / n) : sum;
                }
                var (r, c) = ParseA1(name);
                return Num(s.Cells[r, c].Value);
            }
            IEnumerable<double> RangeOrExpr()
            {
                int save = p;
                while (p < t.Length && (char.IsLetterOrDigit(t[p]) || t[p] == '$')) p++;
                if (p < t.Length && t[p] == ':')
                {
                    var (r1, c1) = ParseA1(t.Substring(save, p - save)); p++; int st = p;
                    while (p < t.Length && (char.IsLetterOrDigit(t[p]) || t[p] == '$')) p++;
                    var (r2, c2) = ParseA1(t.Substring(st, p - st));
                    var list = new List<double>();
                    for (int r = r1; r <= r2; r++) for (int c = c1; c <= c2; c++) list.Add(Num(s.Cells[r, c].Value));
                    return list;
                }
                p = save; return new[] { Expr() };
            }
            static double Num(object v) { if (v == null) return 0; double.TryParse(Convert.ToString(v), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out var d); return d; }
        }
    }

    public class SheetViewCollection : List<SheetView>
    {
        public new void AddRange(IEnumerable<SheetView> sheets) => base.AddRange(sheets);
    }

    /// <summary>The spreadsheet control: sheets of cells drawn as a plain grid.</summary>
    public class FpSpread : Control, System.ComponentModel.ISupportInitialize
    {
        public FpSpread() { DoubleBuffered = true; ResizeRedraw = true; }
        public SheetViewCollection Sheets { get; } = new SheetViewCollection();
        public int ActiveSheetIndex { get; set; }
        /// <summary>The sheet being shown; a spread without sheets gets one.</summary>
        public SheetView ActiveSheet
        {
            get { if (Sheets.Count == 0) Sheets.Add(new SheetView()); var s = Sheets[Math.Max(0, Math.Min(ActiveSheetIndex, Sheets.Count - 1))]; s.Owner = this; return s; }
            set { if (!Sheets.Contains(value)) Sheets.Add(value); ActiveSheetIndex = Sheets.IndexOf(value); }
        }
        public bool AllowColumnMove { get; set; }
        public bool AllowRowMove { get; set; }
        public bool AllowDragFill { get; set; }
        public bool EditModeReplace { get; set; }
        public event EventHandler<CellClickEventArgs> CellClick;
        public void BeginInit() { }
        public void EndInit() { }
        public void Reset() { Sheets.Clear(); Sheets.Add(new SheetView()); ActiveSheetIndex = 0; Invalidate(); }

        /// <summary>The shown rows or columns of a header or the data: index, start and size, from the given start on, the hidden ones left out.</summary>
        static List<(int i, int at, int size)> Lay(int count, int start, Func<int, float> size, Func<int, bool> shown, int limit)
        {
            var list = new List<(int, int, int)>();
            for (int i = 0; i < count && start < limit; i++)
                if (shown(i)) { int n = (int)size(i); list.Add((i, start, n)); start += n; }
            return list;
        }
        /// <summary>The sheet's layout: the row header's columns and the data columns across, the column header's rows and the data rows down.</summary>
        (List<(int i, int at, int size)> hc, List<(int i, int at, int size)> dc, List<(int i, int at, int size)> hr, List<(int i, int at, int size)> dr) Layout(SheetView s)
        {
            var hc = Lay(s.RowHeader.Visible ? s.RowHeader.ColumnCount : 0, 0, i => s.RowHeader.Columns[i].Width, i => s.RowHeader.Columns[i].Visible, Width);
            var hr = Lay(s.ColumnHeader.Visible ? s.ColumnHeader.RowCount : 0, 0, i => s.ColumnHeader.Rows[i].Height, i => s.ColumnHeader.Rows[i].Visible, Height);
            int left = hc.Sum(x => x.size), top = hr.Sum(x => x.size);
            return (hc, Lay(s.ColumnCount, left, i => s.Columns[i].Width, i => s.Columns[i].Visible, Width), hr, Lay(s.RowCount, top, i => s.Rows[i].Height, i => s.Rows[i].Visible, Height));
        }
        /// <summary>Draws the column header above the cells, the row header beside them, and the cells; a span is drawn as one cell over the shown rows and columns it covers.</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Sheets.Count == 0) return;
            var s = ActiveSheet;
            var (hc, dc, hr, dr) = Layout(s);
            // Header cells show only text put into them, so a new sheet's headers are blank.
            // Spread labels column headers A, B, C and row headers 1, 2, 3 by default.
            Draw(e.Graphics, s, s.ColumnHeader, hr, dc, SystemColors.Control);
            Draw(e.Graphics, s, s.RowHeader, dr, hc, SystemColors.Control);
            Draw(e.Graphics, s, s.Area, dr, dc, Color.Empty);
        }
        static void Draw(Graphics g, SheetView s, CellArea area, List<(int i, int at, int size)> rows, List<(int i, int at, int size)> cols, Color back)
        {
            foreach (var r in rows)
                foreach (var c in cols)
                {
                    var span = area.Spans.FirstOrDefault(x => r.i >= x.Row && r.i < x.Row + x.RowCount && c.i >= x.Column && c.i < x.Column + x.ColumnCount);
                    var rect = new Rectangle(c.at, r.at, c.size, r.size);
                    var cell = area.Cells[r.i, c.i];
                    if (span != null)
                    {
                        // drawn from its first shown cell, with the text of its first cell
                        var sc = cols.Where(x => x.i >= span.Column && x.i < span.Column + span.ColumnCount).ToList();
                        var sr = rows.Where(x => x.i >= span.Row && x.i < span.Row + span.RowCount).ToList();
                        if (sc[0].i != c.i || sr[0].i != r.i) continue;
                        rect.Size = new Size(sc.Sum(x => x.size), sr.Sum(x => x.size));
                        cell = area.Cells[span.Row, span.Column];
                    }
                    var fill = cell.BackColor != Color.Empty ? cell.BackColor : back;
                    if (fill != Color.Empty) using (var b = new SolidBrush(fill)) g.FillRectangle(b, rect);
                    // Grid lines are drawn as one LightGray rectangle per cell whenever the
                    // horizontal line type is not None, and always in the headers. The GridLine
                    // colour and VerticalGridLine are not read, unlike Spread.
                    if (s.HorizontalGridLine.Type != GridLineType.None || back != Color.Empty) g.DrawRectangle(Pens.LightGray, rect);
                    var text = cell.Text;
                    // Text is drawn from the rectangle's top left, so a cell's HorizontalAlignment
                    // and VerticalAlignment have no effect here, unlike Spread.
                    if (text != "") using (var b = new SolidBrush(cell.ForeColor)) g.DrawString(text, cell.Font, b, rect);
                }
        }
        /// <summary>A click on a cell makes it the active cell; a click on the headers selects none.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            var s = ActiveSheet; if (s == null) return;
            var (hc, dc, hr, dr) = Layout(s);
            var row = dr.FirstOrDefault(x => e.Y >= x.at && e.Y < x.at + x.size); var col = dc.FirstOrDefault(x => e.X >= x.at && e.X < x.at + x.size);
            if (row.size == 0 || col.size == 0) return;
            // A press only moves the active cell. There is no edit mode or range selection here,
            // so typing into the grid changes nothing, unlike Spread.
            s.ActiveRowIndex = row.i; s.ActiveColumnIndex = col.i;
            CellClick?.Invoke(this, new CellClickEventArgs(s, s.ActiveRowIndex, s.ActiveColumnIndex, e.Button));
        }

        // ---- files ----
        public bool Save(string fileName, bool dataOnly) { using (var f = File.Create(fileName)) return Save(f, dataOnly); }
        /// <summary>Writes the sheets: the cells (values, formulas, tags, back colours, locks) and spans of the data area and of both headers, the headers' sizes, the hidden rows and columns and the rows' heights and columns' widths.</summary>
        public bool Save(Stream stream, bool dataOnly)
        {
            // dataOnly is not read, whereas Spread saves just the data when it is true.
            var root = new XElement("Spread");
            foreach (var s in Sheets)
            {
                var sx = new XElement("Sheet", new XAttribute("Name", s.SheetName), new XAttribute("Rows", s.RowCount), new XAttribute("Columns", s.ColumnCount),
                    new XAttribute("HeaderRows", s.ColumnHeader.RowCount), new XAttribute("HeaderColumns", s.RowHeader.ColumnCount),
                    new XAttribute("HiddenRows", string.Join(" ", s.Rows.Hidden)), new XAttribute("HiddenColumns", string.Join(" ", s.Columns.Hidden)),
                    new XAttribute("HiddenHeaderRows", string.Join(" ", s.ColumnHeader.Rows.Hidden)), new XAttribute("HiddenHeaderColumns", string.Join(" ", s.RowHeader.Columns.Hidden)),
                    new XAttribute("ColumnWidths", s.Columns.Sizes), new XAttribute("RowHeights", s.Rows.Sizes),
                    new XAttribute("HeaderRowHeights", s.ColumnHeader.Rows.Sizes), new XAttribute("HeaderColumnWidths", s.RowHeader.Columns.Sizes));
                SaveCells(sx, "Cell", s.Area);
                SaveCells(sx, "ColumnHeaderCell", s.ColumnHeader);
                SaveCells(sx, "RowHeaderCell", s.RowHeader);
                root.Add(sx);
            }
            new XDocument(root).Save(stream);
            return true;
        }
        static void SaveCells(XElement sx, string name, CellArea area)
        {
            foreach (var r in area.Spans) sx.Add(new XElement(name + "Span", new XAttribute("Row", r.Row), new XAttribute("Column", r.Column), new XAttribute("RowCount", r.RowCount), new XAttribute("ColumnCount", r.ColumnCount)));
            foreach (var kv in area.cells.Where(k => k.Value.Value != null || k.Value.Formula != null || k.Value.Tag != null || k.Value.BackColor != null || k.Value.Locked != null))
            {
                var cx = new XElement(name, new XAttribute("Row", kv.Key.Item1), new XAttribute("Column", kv.Key.Item2));
                if (kv.Value.Formula != null) cx.Add(new XAttribute("Formula", kv.Value.Formula));
                else if (kv.Value.Value != null) cx.Add(new XAttribute("Type", kv.Value.Value.GetType().FullName), new XAttribute("Value", Convert.ToString(kv.Value.Value, System.Globalization.CultureInfo.InvariantCulture)));
                if (kv.Value.Tag != null) cx.Add(new XAttribute("Tag", Convert.ToString(kv.Value.Tag, System.Globalization.CultureInfo.InvariantCulture)));
                if (kv.Value.BackColor != null) cx.Add(new XAttribute("BackColor", kv.Value.BackColor.Value.ToArgb()));
                if (kv.Value.Locked != null) cx.Add(new XAttribute("Locked", kv.Value.Locked.Value));
                sx.Add(cx);
            }
        }
        public bool Open(string fileName) { using (var f = File.OpenRead(fileName)) return Open(f); }
        public bool Open(Stream stream)
        {
            var doc = XDocument.Load(stream);
            Sheets.Clear();
            foreach (var sx in doc.Root.Elements("Sheet"))
            {
                var s = new SheetView((string)sx.Attribute("Name")) { RowCount = (int)sx.Attribute("Rows"), ColumnCount = (int)sx.Attribute("Columns") };
                s.ColumnHeader.RowCount = (int?)sx.Attribute("HeaderRows") ?? 1;
                s.RowHeader.ColumnCount = (int?)sx.Attribute("HeaderColumns") ?? 1;
                foreach (var i in Indexes(sx, "HiddenRows")) s.Rows[i].Visible = false;
                foreach (var i in Indexes(sx, "HiddenColumns")) s.Columns[i].Visible = false;
                foreach (var i in Indexes(sx, "HiddenHeaderRows")) s.ColumnHeader.Rows[i].Visible = false;
                foreach (var i in Indexes(sx, "HiddenHeaderColumns")) s.RowHeader.Columns[i].Visible = false;
                foreach (var (i, n) in Sizes(sx, "ColumnWidths")) s.Columns[i].Width = n;
                foreach (var (i, n) in Sizes(sx, "RowHeights")) s.Rows[i].Height = n;
                foreach (var (i, n) in Sizes(sx, "HeaderRowHeights")) s.ColumnHeader.Rows[i].Height = n;
                foreach (var (i, n) in Sizes(sx, "HeaderColumnWidths")) s.RowHeader.Columns[i].Width = n;
                OpenCells(sx, "Cell", s.Area);
                OpenCells(sx, "ColumnHeaderCell", s.ColumnHeader);
                OpenCells(sx, "RowHeaderCell", s.RowHeader);
                Sheets.Add(s);
            }
            if (Sheets.Count == 0) Sheets.Add(new SheetView());
            ActiveSheetIndex = 0; Invalidate();
            return true;
        }
        static IEnumerable<int> Indexes(XElement sx, string name) => ((string)sx.Attribute(name) ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(int.Parse);
        static IEnumerable<(int, float)> Sizes(XElement sx, string name) => ((string)sx.Attribute(name) ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.Split(':')).Select(x => (int.Parse(x[0]), float.Parse(x[1], System.Globalization.CultureInfo.InvariantCulture)));
        static void OpenCells(XElement sx, string name, CellArea area)
        {
            foreach (var rx in sx.Elements(name + "Span")) area.Spans.Add(new CellRange((int)rx.Attribute("Row"), (int)rx.Attribute("Column"), (int)rx.Attribute("RowCount"), (int)rx.Attribute("ColumnCount")));
            foreach (var cx in sx.Elements(name))
            {
                var cell = area.Cells[(int)cx.Attribute("Row"), (int)cx.Attribute("Column")];
                if (cx.Attribute("Formula") != null) cell.Formula = (string)cx.Attribute("Formula");
                else if (cx.Attribute("Type") != null)
                {
                    var type = Type.GetType((string)cx.Attribute("Type")) ?? typeof(string);
                    cell.Value = Convert.ChangeType((string)cx.Attribute("Value"), type, System.Globalization.CultureInfo.InvariantCulture);
                }
                if (cx.Attribute("Tag") != null) cell.Tag = (string)cx.Attribute("Tag");
                if (cx.Attribute("BackColor") != null) cell.BackColor = Color.FromArgb((int)cx.Attribute("BackColor"));
                if (cx.Attribute("Locked") != null) cell.Locked = (bool)cx.Attribute("Locked");
            }
        }
        public bool OpenExcel(string fileName) { using (var f = File.OpenRead(fileName)) return OpenExcel(f); }
        public bool OpenExcel(Stream stream)
        {
            using (var wb = new ClosedXML.Excel.XLWorkbook(stream))
            {
                Sheets.Clear();
                foreach (var ws in wb.Worksheets)
                {
                    var s = new SheetView(ws.Name);
                    var used = ws.RangeUsed();
                    if (used != null) { s.RowCount = Math.Max(s.RowCount, used.LastRow().RowNumber()); s.ColumnCount = Math.Max(s.ColumnCount, used.LastColumn().ColumnNumber()); }
                    foreach (var c in ws.CellsUsed())
                    {
                        var cell = s.Cells[c.Address.RowNumber - 1, c.Address.ColumnNumber - 1];
                        if (c.HasFormula) cell.Formula = c.FormulaA1;
                        else if (!c.Value.IsBlank) cell.Value = c.Value.IsNumber ? c.Value.GetNumber() : c.Value.IsDateTime ? c.Value.GetDateTime() : c.Value.IsBoolean ? c.Value.GetBoolean() : c.GetFormattedString();
                        // Only values, formulas and bold come in, and the workbook's other
                        // formatting is dropped. Spread's OpenExcel brings formatting in as well.
                        if (c.Style.Font.Bold) cell.Font = new Font(s.DefaultFont, FontStyle.Bold);
                    }
                    Sheets.Add(s);
                }
            }
            if (Sheets.Count == 0) Sheets.Add(new SheetView());
            ActiveSheetIndex = 0; Invalidate();
            return true;
        }
        public bool SaveExcel(string fileName) { using (var f = File.Create(fileName)) return SaveExcel(f); }
        public bool SaveExcel(Stream stream)
        {
            using (var wb = new ClosedXML.Excel.XLWorkbook())
            {
                foreach (var s in Sheets)
                {
                    var ws = wb.Worksheets.Add(string.IsNullOrEmpty(s.SheetName) ? "Sheet" + (wb.Worksheets.Count + 1) : s.SheetName);
                    foreach (var kv in s.Area.cells)
                    {
                        var c = ws.Cell(kv.Key.Item1 + 1, kv.Key.Item2 + 1);
                        if (kv.Value.Formula != null) c.FormulaA1 = kv.Value.Formula;
                        else if (kv.Value.Value != null) c.Value = ClosedXML.Excel.XLCellValue.FromObject(kv.Value.Value);
                        // Only the data area's values, formulas and bold are written; header
                        // cells, spans, colours and sizes are left out of the workbook.
                        if (kv.Value.Font != null && kv.Value.Font.Bold) c.Style.Font.Bold = true;
                    }
                }
                if (wb.Worksheets.Count == 0) wb.Worksheets.Add("Sheet1");
                wb.SaveAs(stream);
            }
            return true;
        }
        /// <summary>Prints the sheet; with PrintToPdf set, writes its cell texts to the PDF file named in PrintInfo.</summary>
        public void PrintSheet(SheetView sheet)
        {
            // With PrintToPdf unset or no PdfFileName, nothing happens. ShowPrintDialog, Preview,
            // ShowGrid and UseMax are never read, whereas Spread sends the sheet to the printer or
            // to a preview.
            var pi = sheet.PrintInfo;
            if (pi != null && pi.PrintToPdf && !string.IsNullOrEmpty(pi.PdfFileName))
            {
                var lines = new List<string>();
                for (int r = 0; r <= sheet.GetLastNonEmptyRow(NonEmptyItemFlag.Data); r++)
                {
                    var row = new List<string>();
                    for (int c = 0; c <= sheet.GetLastNonEmptyColumn(NonEmptyItemFlag.Data); c++) row.Add(sheet.Cells[r, c].Text);
                    lines.Add(string.Join("\t", row));
                }
                // The PDF holds cell texts joined by tabs (which PdfText turns into four spaces),
                // 60 lines to a page. It does not show the grid as Spread draws it.
                SimplePdf.Write(pi.PdfFileName, lines);
            }
        }
    }

    /// <summary>Formula entry box tied to a spread: shows and edits the active cell's formula or text; a locked cell keeps its content (the sheet is protected, as by default).</summary>
    public class FormulaTextBox : TextBox
    {
        FpSpread spread;
        public void Attach(FpSpread s) { spread = s; }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Enter && spread?.ActiveSheet != null)
            {
                var s = spread.ActiveSheet; var c = s.Cells[s.ActiveRowIndex, s.ActiveColumnIndex];
                if (c.Locked) return;
                // The box is read only when Enter is pressed and is never filled from the active
                // cell here, whereas Spread's formula box follows the active cell.
                if (Text.StartsWith("=")) c.Formula = Text; else c.Text = Text;
                spread.Invalidate();
            }
        }
    }
    public class FormulaProvider : System.ComponentModel.Component, System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Writes lines of text as a plain one-font PDF.</summary>
    internal static class SimplePdf
    {

        static readonly System.Text.Encoding Ansi = System.Text.Encoding.GetEncoding(1252, System.Text.EncoderFallback.ReplacementFallback, System.Text.DecoderFallback.ReplacementFallback);
        /// <summary>A line as a PDF string: WinAnsi bytes (the Hungarian double-acute letters in the font's extra codes), escaped.</summary>
        static string PdfText(string l)
        {
            var sb = new System.Text.StringBuilder();
            foreach (var c in l ?? "")
            {
                switch (c)
                {
                    case 'Ő': sb.Append((char)129); continue;
                    case 'ő': sb.Append((char)141); continue;
                    case 'Ű': sb.Append((char)143); continue;
                    case 'ű': sb.Append((char)144); continue;
                    case '\\': case '(': case ')': sb.Append('\\').Append(c); continue;
                    case '\t': sb.Append("    "); continue;
                }
                var b = Ansi.GetBytes(new[] { c });
                sb.Append((char)b[0]);
            }
            return sb.ToString();
        }
        public static void Write(string path, IList<string> lines)
        {
            var objs = new List<string>();
            var pages = new List<int>();
            const int perPage = 60;
            int pageCount = Math.Max(1, (lines.Count + perPage - 1) / perPage);
            objs.Add("<< /Type /Catalog /Pages 2 0 R >>");
            objs.Add(null);
            objs.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding << /Type /Encoding /BaseEncoding /WinAnsiEncoding /Differences [129 /Ohungarumlaut 141 /ohungarumlaut 143 /Uhungarumlaut 144 /uhungarumlaut] >> >>");
            for (int p = 0; p < pageCount; p++)
            {
                var sb = new System.Text.StringBuilder("BT /F1 9 Tf 40 800 Td 12 TL\n");
                foreach (var l in lines.Skip(p * perPage).Take(perPage))
                    sb.Append('(').Append(PdfText(l)).Append(") Tj T*\n");
                sb.Append("ET");
                var content = sb.ToString();
                objs.Add("<< /Length " + System.Text.Encoding.GetEncoding(28591).GetByteCount(content) + " >>\nstream\n" + content + "\nendstream");
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " + objs.Count + " 0 R >>");
                pages.Add(objs.Count);
            }
            objs[1] = "<< /Type /Pages /Kids [" + string.Join(" ", pages.Select(n => n + " 0 R")) + "] /Count " + pages.Count + " >>";
            var enc = System.Text.Encoding.GetEncoding(28591);
            using (var f = File.Create(path))
            {
                var offsets = new List<long>();
                void W(string s) { var b = enc.GetBytes(s); f.Write(b, 0, b.Length); }
                W("%PDF-1.4\n");
                for (int i = 0; i < objs.Count; i++) { offsets.Add(f.Position); W((i + 1) + " 0 obj\n" + objs[i] + "\nendobj\n"); }
                long xref = f.Position;
                W("xref\n0 " + (objs.Count + 1) + "\n0000000000 65535 f \n");
                foreach (var o in offsets) W(o.ToString("D10") + " 00000 n \n");
                W("trailer\n<< /Size " + (objs.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            }
        }
    }
}

namespace FarPoint.Win.Spread.Model
{
    public enum ReferenceStyle { A1, R1C1 }
    public class CellRange
    {
        public CellRange(int row, int column, int rowCount, int columnCount) { Row = row; Column = column; RowCount = rowCount; ColumnCount = columnCount; }
        public int Row { get; }
        public int Column { get; }
        public int RowCount { get; }
        public int ColumnCount { get; }
    }
}

namespace FarPoint.Win.Spread.CellType
{
    public interface ICellType { }
    public class NumberCellType : ICellType
    {
        public int DecimalPlaces { get; set; } = 2;
        public bool NegativeRed { get; set; }
        public string Separator { get; set; }
        public string DecimalSeparator { get; set; }
    }
}

namespace FarPoint.Win.Spread.Design
{
    /// <summary>The spread's designer dialogs; here they change nothing.</summary>
    public static class ExternalDialogs
    {
        /// <summary>
        /// No dialog is shown here, whereas Spread opens its editor dialog for the user.
        /// </summary>
        public static DialogResult BorderEditor(FpSpread spread) => DialogResult.Cancel;
        public static DialogResult CellTypeEditor(FpSpread spread) => DialogResult.Cancel;
    }
}
