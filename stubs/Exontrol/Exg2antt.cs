// Stand-in for the exontrol gantt ActiveX interop (exontrol.EXG2ANTTLib.exg2antt) and its print
// component (exontrol.EXPRINTLib.exprint): a Windows Forms control holding a tree of items with cell
// values per column and bars on a date chart, drawn plainly. The runtime key is kept as given; the
// stand-in checks no licence of its own.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace exontrol.EXG2ANTTLib
{
    public enum GridLinesEnum { exNoLines = 0, exAllLines = -1, exRowLines = -2, exHLines = 1, exVLines = 2 }
    public enum LinesAtRootEnum { exNoLinesAtRoot = 0, exLinesAtRoot = -1, exGroupLinesAtRoot = 1 }
    public enum ExpandButtonEnum { exNoButtons = 0, exPlus = -1, exArrow = 1 }
    public enum HierarchyLineEnum { exNoLine = 0, exDotLine = -1, exSolidLine = 1 }
    public enum ValueFormatEnum { exText = 0, exHTML = -1, exComputedField = 2 }
    public enum WeekDayEnum { exSunday = 0, exMonday = 1, exTuesday, exWednesday, exThursday, exFriday, exSaturday }
    public enum UnitEnum { exYear = 0x10, exHalfYear = 0x11, exQuarterYear = 0x12, exMonth = 0x100, exThirdMonth = 0x101, exWeek = 0x1000, exDay = 0x10000, exHour = 0x100000 }
    public enum OverviewVisibleEnum { exOverviewHidden = 0, exOverviewShowAll = -1, exShowAll = -1 }
    public enum OverviewZoomEnum { exDisableZoom = 0, exZoomOnRClick = -1, exAlwaysZoom = 1 }
    public enum ShapeBarEnum { exShapeEmpty = 0, exShapeSolid = 1, exShapeSolidUp = 2, exShapeSolidDown = 3, exShapeSolidCenter = 4 }
    public enum ShapeCornerEnum { exShapeIconEmpty = 0, exShapeIconLeft = 2, exShapeIconRight = 3 }
    public enum OverlaidBarsTypeEnum { exOverlaidBarsNone = 0, exOverlaidBarsTransparent = 1, exOverlaidBarsIntersect = 3 }
    public enum EditTypeEnum { ReadOnly = 0, EditType = 1 }
    public enum SortOrderEnum { SortNone = 0, SortAscending = 1, SortDescending = 2 }
    public enum ItemBarPropertyEnum { exBarName = 0, exBarStart = 1, exBarEnd = 2, exBarCaption = 3, exBarColor = 33, exBarPercent = 10, exBarShowPercentCaption = 12, exBarResizable = 13, exBarMovable = 14, exBarShowProgressMark = 15, exBarShowOverlaid = 16 }

    public class Editor
    {
        public EditTypeEnum EditType { get; set; }
        public void ExpandAll() { }
    }

    public class Column
    {
        internal Column(int index, object caption) { Index = index; Caption = Convert.ToString(caption); Key = Caption; }
        public int Index { get; internal set; }
        public string Caption { get; set; }
        public string Key { get; set; }
        public int Width { get; set; } = 96;
        public bool Visible { get; set; } = true;
        /// <summary>
        /// Setting SortOrder only stores it and leaves the items in insertion order in this stub,
        /// whereas the exontrol control sorts the items by the column.
        /// </summary>
        public SortOrderEnum SortOrder { get; set; }
        public Editor Editor { get; } = new Editor();
    }

    public class Columns : IEnumerable
    {
        readonly List<Column> list = new List<Column>();
        readonly exg2antt owner;
        internal Columns(exg2antt owner) { this.owner = owner; }
        public int Count => list.Count;
        /// <summary>A column by index, or by caption or key.</summary>
        public Column this[object index] => index is string s ? list.FirstOrDefault(c => c.Key == s || c.Caption == s) : list[Convert.ToInt32(index)];
        public Column Add(object caption) { var c = new Column(list.Count, caption); list.Add(c); owner.Redraw(); return c; }
        /// <summary>Removes the columns and with them the items, whose cells they hold.</summary>
        public void Clear() { list.Clear(); owner.Items.RemoveAllItems(); }
        public IEnumerator GetEnumerator() => list.GetEnumerator();
        internal IEnumerable<Column> All => list;
    }

    /// <summary>A bar kind of the chart (its look).</summary>
    public class Bar
    {
        internal Bar(string name) { Name = name; }
        public string Name { get; }
        public Color Color { get; set; } = Color.Blue;
        /// <summary>
        /// Of a bar kind's settings, only Color and StartColor reach this stub's drawing. Shape,
        /// corner shapes, pattern, height, histogram and overlay settings are only stored, where
        /// the exontrol control paints bars with them.
        /// </summary>
        public ShapeBarEnum Shape { get; set; } = ShapeBarEnum.exShapeSolid;
        public ShapeCornerEnum StartShape { get; set; }
        public ShapeCornerEnum EndShape { get; set; }
        public Color StartColor { get; set; }
        public Color EndColor { get; set; }
        public int Pattern { get; set; }
        public int Height { get; set; } = -1;
        public int HistogramPattern { get; set; }
        public Color HistogramColor { get; set; }
        public Color HistogramRulerLinesColor { get; set; }
        public OverlaidBarsTypeEnum OverlaidType { get; set; }
        internal Bar CopyAs(string name) => new Bar(name) { Color = Color, Shape = Shape, StartShape = StartShape, EndShape = EndShape, StartColor = StartColor, EndColor = EndColor, Pattern = Pattern, Height = Height, HistogramPattern = HistogramPattern, HistogramColor = HistogramColor, OverlaidType = OverlaidType };
    }
    public class Bars : IEnumerable
    {
        readonly Dictionary<string, Bar> bars = new Dictionary<string, Bar>(StringComparer.OrdinalIgnoreCase);
        internal Bars() { foreach (var n in new[] { "Task", "Split", "Progress", "Milestone", "Summary", "ProjectSummary", "Deadline" }) bars[n] = new Bar(n); bars["Milestone"].Shape = ShapeBarEnum.exShapeSolidDown; }
        public Bar this[object name] => Get(Convert.ToString(name));
        internal Bar Get(string name) { var n = name.Split('%')[0]; return bars.TryGetValue(n, out var b) ? b : bars["Task"]; }
        public Bar Add(string name) { var b = new Bar(name); bars[name.Split('%')[0]] = b; return b; }
        public Bar Copy(string source, string name) { var b = Get(source).CopyAs(name); bars[name] = b; return b; }
        public IEnumerator GetEnumerator() => bars.Values.GetEnumerator();
    }

    public class Level
    {
        /// <summary>
        /// This stub draws neither Label, ToolTip nor Unit. It heads every day column with its own
        /// month.day caption, whereas the exontrol control builds each level's header from Label
        /// and Unit.
        /// </summary>
        public string Label { get; set; } = "<%mmm%> <%d%>";
        public string ToolTip { get; set; }
        public UnitEnum Unit { get; set; } = UnitEnum.exDay;
    }

    /// <summary>Values of a property that takes arguments, read and set as P(a, b).</summary>
    public class IndexedProperty<TKey, TValue>
    {
        readonly Func<TKey, TValue> get; readonly Action<TKey, TValue> set;
        internal IndexedProperty(Func<TKey, TValue> get, Action<TKey, TValue> set) { this.get = get; this.set = set; }
        public TValue this[TKey key] { get => get(key); set => set(key, value); }
    }
    public class IndexedProperty2<TValue>
    {
        readonly Func<object, object, TValue> get; readonly Action<object, object, TValue> set;
        internal IndexedProperty2(Func<object, object, TValue> get, Action<object, object, TValue> set) { this.get = get; this.set = set; }
        public TValue this[object a, object b] { get => get(a, b); set => set(a, b, value); }
    }
    public class IndexedProperty3
    {
        readonly Func<object, object, object, object> get; readonly Action<object, object, object, object> set;
        internal IndexedProperty3(Func<object, object, object, object> get, Action<object, object, object, object> set) { this.get = get; this.set = set; }
        public object this[object a, object b, object c] { get => get(a, b, c); set => set(a, b, c, value); }
    }

    public class Chart
    {
        readonly exg2antt owner;
        readonly List<Level> levels = new List<Level> { new Level() };
        readonly HashSet<DateTime> selectedDates = new HashSet<DateTime>();
        readonly Dictionary<bool, int> paneWidth = new Dictionary<bool, int> { [false] = 0, [true] = 0 };
        internal Chart(exg2antt owner)
        {
            this.owner = owner;
            Level = new IndexedProperty<int, Level>(i => { while (levels.Count <= i) levels.Add(new Level()); return levels[i]; }, (i, v) => { });
            SelectDate = new IndexedProperty<object, bool>(d => selectedDates.Contains(Convert.ToDateTime(d).Date), (d, v) => { if (v) selectedDates.Add(Convert.ToDateTime(d).Date); else selectedDates.Remove(Convert.ToDateTime(d).Date); });
            PaneWidth = new IndexedProperty<bool, int>(b => paneWidth[b], (b, v) => { paneWidth[b] = v; owner.Redraw(); });
        }
        public Bars Bars { get; } = new Bars();
        public IndexedProperty<int, Level> Level { get; }
        public int LevelCount { get => levels.Count; set { while (levels.Count < value) levels.Add(new Level()); while (levels.Count > value && value > 0) levels.RemoveAt(levels.Count - 1); } }
        public IndexedProperty<object, bool> SelectDate { get; }
        public IndexedProperty<bool, int> PaneWidth { get; }
        public int PaneWidthRight { get => paneWidth[true]; set => PaneWidth[true] = value; }
        object firstVisibleDate = DateTime.Today;
        public object FirstVisibleDate { get => firstVisibleDate; set { firstVisibleDate = value; owner.hScroll.Value = 0; owner.Redraw(); } }
        internal DateTime FirstDate => DateTime.TryParse(Convert.ToString(firstVisibleDate), out var d) ? d.Date : DateTime.Today;
        public object StartPrintDate { get; set; }
        public object EndPrintDate { get; set; }
        public WeekDayEnum FirstWeekDay { get; set; }
        public int UnitWidth { get; set; } = 18;
        public Color MarkNowColor { get; set; } = Color.Red;
        public int MarkNowWidth { get; set; } = 1;
        /// <summary>
        /// This stub holds chart gridlines, the overview, overview zoom and bar linking but never
        /// draws or acts on them, unlike the exontrol chart, which shows them.
        /// </summary>
        public GridLinesEnum DrawGridLines { get; set; }
        public OverviewVisibleEnum OverviewVisible { get; set; }
        public OverviewZoomEnum AllowOverviewZoom { get; set; }
        public bool AllowLinkBars { get; set; }
    }

    internal class ItemBar
    {
        public string Name, Key, Caption; public DateTime Start, End;
        public readonly Dictionary<ItemBarPropertyEnum, object> Props = new Dictionary<ItemBarPropertyEnum, object>();
    }
    internal class Item
    {
        public int Handle, Parent; public bool Expanded = true, Selectable = true;
        public readonly Dictionary<int, object> Cells = new Dictionary<int, object>();
        public readonly Dictionary<int, ValueFormatEnum> Formats = new Dictionary<int, ValueFormatEnum>();
        public readonly List<ItemBar> Bars = new List<ItemBar>();
    }

    /// <summary>The items (rows) of the control, addressed by handle (0 is none).</summary>
    public class Items
    {
        readonly exg2antt owner;
        internal readonly List<Item> list = new List<Item>();
        internal readonly List<int> selected = new List<int>();
        int next = 1;
        internal Items(exg2antt owner)
        {
            this.owner = owner;
            CellValue = new IndexedProperty2<object>((i, c) => Find(i)?.Cells.TryGetValue(ColumnIndex(c), out var v) == true ? v : null, (i, c, v) => { Find(i).Cells[ColumnIndex(c)] = v; owner.Redraw(); });
            CellValueFormat = new IndexedProperty2<ValueFormatEnum>((i, c) => Find(i)?.Formats.TryGetValue(ColumnIndex(c), out var v) == true ? v : ValueFormatEnum.exText, (i, c, v) => Find(i).Formats[ColumnIndex(c)] = v);
            ExpandItem = new IndexedProperty<object, bool>(i => Find(i)?.Expanded ?? false, (i, v) => { Find(i).Expanded = v; owner.Redraw(); });
            SelectableItem = new IndexedProperty<object, bool>(i => Find(i)?.Selectable ?? false, (i, v) => Find(i).Selectable = v);
            SelectItem = new IndexedProperty<object, bool>(i => selected.Contains(Convert.ToInt32(i)), (i, v) => { var h = Convert.ToInt32(i); if (v && !selected.Contains(h)) { if (owner.SingleSel) selected.Clear(); selected.Add(h); } else if (!v) selected.Remove(h); owner.Redraw(); });
            SelectedItem = new IndexedProperty<int, int>(n => n < selected.Count ? selected[n] : 0, (n, v) => { });
            ItemBar = new IndexedProperty3((i, k, p) => GetBar(i, k, p), (i, k, p, v) => SetBar(i, k, p, v));
        }
        int ColumnIndex(object c) => c is string s ? owner.Columns[s]?.Index ?? -1 : Convert.ToInt32(c);
        internal Item Find(object handle) { var h = Convert.ToInt32(handle); return list.FirstOrDefault(x => x.Handle == h); }
        public IndexedProperty2<object> CellValue { get; }
        public IndexedProperty2<ValueFormatEnum> CellValueFormat { get; }
        public IndexedProperty<object, bool> ExpandItem { get; }
        public IndexedProperty<object, bool> SelectableItem { get; }
        public IndexedProperty<object, bool> SelectItem { get; }
        public IndexedProperty<int, int> SelectedItem { get; }
        public IndexedProperty3 ItemBar { get; }
        public int SelectCount => selected.Count;
        public int FocusItem => selected.Count > 0 ? selected[0] : 0;
        public int AddItem(object caption = null) => InsertItem(0, caption);
        public int InsertItem(object parent, object caption = null)
        {
            var it = new Item { Handle = next++, Parent = Convert.ToInt32(parent ?? 0) };
            if (caption != null && !(caption is string s && s == "")) it.Cells[0] = caption;
            // a child goes after its parent's last descendant
            int at = list.Count;
            if (it.Parent != 0) { var pi = list.FindIndex(x => x.Handle == it.Parent); at = pi + 1; while (at < list.Count && IsDescendant(list[at], it.Parent)) at++; }
            list.Insert(at, it);
            owner.Redraw();
            return it.Handle;
        }
        bool IsDescendant(Item x, int ancestor) { while (x != null && x.Parent != 0) { if (x.Parent == ancestor) return true; x = Find(x.Parent); } return false; }
        /// <summary>The first item whose cell in the column equals the value; 0 if none.</summary>
        public int FindItem(object value, object column = null)
        {
            int c = column == null ? 0 : ColumnIndex(column);
            return list.FirstOrDefault(x => x.Cells.TryGetValue(c, out var v) && Equals(Convert.ToString(v), Convert.ToString(value)))?.Handle ?? 0;
        }
        public void RemoveAllItems() { list.Clear(); selected.Clear(); owner.Redraw(); }
        public void AddBar(object item, object barName, object dateStart, object dateEnd, object key = null, object text = null)
        {
            var it = Find(item);
            var k = Convert.ToString(key ?? "");
            it.Bars.RemoveAll(b => b.Key == k);
            it.Bars.Add(new ItemBar { Name = Convert.ToString(barName), Key = k, Start = Convert.ToDateTime(dateStart), End = Convert.ToDateTime(dateEnd), Caption = Convert.ToString(text ?? "") });
            owner.Redraw();
        }
        object GetBar(object item, object key, object prop)
        {
            var b = Find(item)?.Bars.FirstOrDefault(x => x.Key == Convert.ToString(key ?? "")); if (b == null) return null;
            switch ((ItemBarPropertyEnum)Convert.ToInt32(prop))
            {
                case ItemBarPropertyEnum.exBarName: return b.Name;
                case ItemBarPropertyEnum.exBarStart: return b.Start;
                case ItemBarPropertyEnum.exBarEnd: return b.End;
                case ItemBarPropertyEnum.exBarCaption: return b.Caption;
                default: return b.Props.TryGetValue((ItemBarPropertyEnum)Convert.ToInt32(prop), out var v) ? v : null;
            }
        }
        void SetBar(object item, object key, object prop, object value)
        {
            var b = Find(item)?.Bars.FirstOrDefault(x => x.Key == Convert.ToString(key ?? "")); if (b == null) return;
            switch ((ItemBarPropertyEnum)Convert.ToInt32(prop))
            {
                case ItemBarPropertyEnum.exBarName: b.Name = Convert.ToString(value); break;
                case ItemBarPropertyEnum.exBarStart: b.Start = Convert.ToDateTime(value); break;
                case ItemBarPropertyEnum.exBarEnd: b.End = Convert.ToDateTime(value); break;
                case ItemBarPropertyEnum.exBarCaption: b.Caption = Convert.ToString(value); break;
                default: b.Props[(ItemBarPropertyEnum)Convert.ToInt32(prop)] = value; break;
            }
            owner.Redraw();
        }
        internal IEnumerable<Item> Visible()
        {
            foreach (var it in list)
            {
                var p = Find(it.Parent); bool show = true;
                while (p != null) { if (!p.Expanded) { show = false; break; } p = Find(p.Parent); }
                if (show) yield return it;
            }
        }
        internal int Depth(Item it) { int d = 0; var p = Find(it.Parent); while (p != null) { d++; p = Find(p.Parent); } return d; }
    }

    public class exg2antt : UserControl
    {
        public static string RuntimeKey { get; set; }

        public delegate void KeyDownEventHandler(object sender, ref short KeyCode, short Shift);
        public delegate void KeyUpEventHandler(object sender, ref short KeyCode, short Shift);
        public delegate void MouseDownEventHandler(object sender, short Button, short Shift, int X, int Y);
        public delegate void ChangeEventHandler(object sender, int Item, int ColIndex, ref object NewValue);
        public delegate void NotifyEventHandler(object sender);

        public new event KeyDownEventHandler KeyDown;
        public new event KeyUpEventHandler KeyUp;
        public event MouseDownEventHandler MouseDownEvent;
        public event ChangeEventHandler Change;
        public event NotifyEventHandler SelectionChanged;
        public event NotifyEventHandler LayoutChanged;
        public event NotifyEventHandler EditCloseEvent;

        int updating;
        readonly VScrollBar vScroll = new VScrollBar { Dock = DockStyle.Right, Visible = false };
        internal readonly HScrollBar hScroll = new HScrollBar { Dock = DockStyle.Bottom, Visible = false };
        public exg2antt()
        {
            Columns = new Columns(this); Items = new Items(this); Chart = new Chart(this); DoubleBuffered = true;
            Controls.Add(vScroll); Controls.Add(hScroll);
            vScroll.ValueChanged += (s, e) => { editor.Visible = false; Invalidate(); };
            hScroll.ValueChanged += (s, e) => Invalidate();
        }
        public Columns Columns { get; }
        public Items Items { get; }
        public Chart Chart { get; }
        public void BeginUpdate() => updating++;
        public void EndUpdate() { if (updating > 0) updating--; Redraw(); }
        internal void Redraw() { if (updating == 0) Invalidate(); }

        /// <summary>
        /// Tree lines, expand buttons, the header, lock, sort-bar and filter-bar colours and most
        /// of the look properties below are only stored. This stub's drawing reads only
        /// TreeColumnIndex, HeaderHeight, DefaultItemHeight, DrawGridLines, GridLineColor and
        /// SelBackColor of them, whereas the exontrol control paints with all of them.
        /// </summary>
        public int TreeColumnIndex { get; set; }
        public bool SingleSel { get; set; } = true;
        public bool SingleSort { get; set; } = true;
        public LinesAtRootEnum LinesAtRoot { get; set; }
        public ExpandButtonEnum HasButtons { get; set; }
        public HierarchyLineEnum HasLines { get; set; }
        public GridLinesEnum DrawGridLines { get; set; }
        public int HeaderHeight { get; set; } = 18;
        public int DefaultItemHeight { get; set; } = 18;
        public bool ColumnsAllowSizing { get; set; }
        public bool MarkSearchColumn { get; set; }
        public int SortBarHeight { get; set; }
        public Image PictureLevelHeader { get; set; }
        public Color BackColorAlternate { get; set; }
        public Color BackColorHeader { get; set; }
        public int BackColorHeader32 { get; set; }
        public Color BackColorLevelHeader { get; set; }
        public Color BackColorLock { get; set; }
        public Color BackColorSortBar { get; set; }
        public int BackColorSortBar32 { get; set; }
        public Color BackColorSortBarCaption { get; set; }
        public int BackColorSortBarCaption32 { get; set; }
        public Color FilterBarBackColor { get; set; }
        public int FilterBarBackColor32 { get; set; }
        public Color FilterBarForeColor { get; set; }
        public Color ForeColorHeader { get; set; }
        public Color ForeColorLock { get; set; }
        public Color ForeColorSortBar { get; set; }
        public Color GridLineColor { get; set; } = Color.LightGray;
        public Color HyperLinkColor { get; set; }
        public Color SelBackColor { get; set; } = SystemColors.Highlight;
        public int SelBackColor32 { get; set; }
        /// <summary>
        /// Render never reads SelForeColor and always draws a selected row's text white in this
        /// stub, rather than in this colour as the exontrol control does.
        /// </summary>
        public Color SelForeColor { get; set; } = SystemColors.HighlightText;
        public Color TooltipCellsColor { get; set; }

        internal int ListWidth => Columns.All.Where(c => c.Visible).Sum(c => c.Width);
        internal int RowHeight => Math.Max(12, DefaultItemHeight);
        internal int DayWidth => Math.Max(4, Chart.UnitWidth);

        /// <summary>The item at a point of the control; 0 if none.</summary>
        public int ItemFromPoint(int x, int y)
        {
            int row = (y - HeaderHeight) / RowHeight + vScroll.Value;
            var vis = Items.Visible().ToList();
            return y >= HeaderHeight && row >= 0 && row < vis.Count ? vis[row].Handle : 0;
        }

        /// <summary>Sets a cell as the user edited it: Change may alter the value, then EditClose follows.</summary>
        void EditCell(int item, int column, object value)
        {
            Change?.Invoke(this, item, column, ref value);
            Items.CellValue[item, column] = value;
            EditCloseEvent?.Invoke(this);
        }

        readonly TextBox editor = new TextBox { Visible = false };
        int editItem, editColumn;
        /// <summary>A double click on a cell of an editable column opens an editor over it; Enter stores the text.</summary>
        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            var p = PointToClient(Cursor.Position);
            var h = ItemFromPoint(p.X, p.Y); if (h == 0) return;
            int x = 0; Column col = null;
            foreach (var c in Columns.All.Where(c => c.Visible)) { if (p.X >= x && p.X < x + c.Width) { col = c; break; } x += c.Width; }
            if (col == null || col.Editor.EditType == EditTypeEnum.ReadOnly) return;
            editItem = h; editColumn = col.Index;
            if (!Controls.Contains(editor)) { Controls.Add(editor); editor.KeyDown += (s, k) => { if (k.KeyCode == Keys.Enter) { editor.Visible = false; EditCell(editItem, editColumn, editor.Text); } else if (k.KeyCode == Keys.Escape) editor.Visible = false; }; }
            int row = Items.Visible().ToList().FindIndex(i => i.Handle == h);
            editor.SetBounds(x, HeaderHeight + (row - vScroll.Value) * RowHeight, col.Width, RowHeight);
            editor.Text = Convert.ToString(Items.CellValue[h, col.Index]);
            editor.Visible = true; editor.Focus();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            var shift = (short)((ModifierKeys.HasFlag(Keys.Shift) ? 1 : 0) | (ModifierKeys.HasFlag(Keys.Control) ? 2 : 0));
            MouseDownEvent?.Invoke(this, (short)(e.Button == MouseButtons.Right ? 2 : 1), shift, e.X, e.Y);
            var h = ItemFromPoint(e.X, e.Y);
            if (h == 0) return;
            if (SingleSel || (shift & 2) == 0) Items.selected.Clear();
            if (Items.Find(h).Selectable && !Items.selected.Contains(h)) Items.selected.Add(h);
            SelectionChanged?.Invoke(this);
            Invalidate();
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            short code = (short)e.KeyCode; KeyDown?.Invoke(this, ref code, (short)((int)e.Modifiers >> 16));
        }
        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            short code = (short)e.KeyCode; KeyUp?.Invoke(this, ref code, (short)((int)e.Modifiers >> 16));
        }
        protected override void OnResize(EventArgs e) { base.OnResize(e); LayoutChanged?.Invoke(this); }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            UpdateScrollBars(e.Graphics);
            Render(e.Graphics, ClientRectangle, Chart.FirstDate.AddDays(hScroll.Value), vScroll.Value);
        }
        /// <summary>A scrollbar over the rows where they don't fit the box, and one over the chart's days from the first visible date to the end of the last bar's caption.</summary>
        void UpdateScrollBars(Graphics g)
        {
            var vis = Items.Visible().ToList();
            SetScroll(vScroll, vis.Count, (ClientSize.Height - HeaderHeight - (hScroll.Visible ? hScroll.Height : 0)) / RowHeight);
            int unit = DayWidth, right = 0;
            foreach (var b in vis.SelectMany(it => it.Bars)) right = Math.Max(right, (int)((b.Start.Date - Chart.FirstDate).TotalDays * unit) + BarWidth(b, unit) + 4 + (int)g.MeasureString(BarText(b), Font).Width);
            SetScroll(hScroll, (right + unit - 1) / unit, (ClientSize.Width - ListWidth - (vScroll.Visible ? vScroll.Width : 0)) / unit);
        }
        static void SetScroll(ScrollBar s, int count, int fit)
        {
            fit = Math.Max(1, fit); s.Visible = count > fit;
            s.Maximum = Math.Max(0, count - 1); s.LargeChange = fit;
            s.Value = s.Visible ? Math.Min(s.Value, Math.Max(0, count - fit)) : 0;
        }
        static int BarWidth(ItemBar b, int unit) => Math.Max(3, (int)((b.End - b.Start).TotalDays * unit));
        static double Percent(ItemBar b) => b.Props.TryGetValue(ItemBarPropertyEnum.exBarPercent, out var pv) ? Convert.ToDouble(pv) : 0;
        static string BarText(ItemBar b) => (b.Caption + (b.Props.TryGetValue(ItemBarPropertyEnum.exBarShowPercentCaption, out var sp) && Convert.ToBoolean(sp) ? " " + Math.Round(Percent(b) * 100) + "%" : "")).Trim();
        /// <summary>Draws the columns, the items from a row on (else the first) and their bars into a rectangle, the chart from a date (else its first visible one).</summary>
        internal void Render(Graphics g, Rectangle area, DateTime? from = null, int top = 0)
        {
            var font = Font; int x = area.Left, rh = RowHeight, hh = HeaderHeight;
            var cols = Columns.All.Where(c => c.Visible).ToList();
            foreach (var c in cols) { g.DrawRectangle(Pens.Gray, x, area.Top, c.Width, hh); g.DrawString(c.Caption, font, Brushes.Black, new RectangleF(x + 2, area.Top + 2, c.Width - 4, hh - 4)); x += c.Width; }
            int chartLeft = x, unit = DayWidth;
            var first = from ?? Chart.FirstDate;
            for (int d = 0; chartLeft + d * unit < area.Right; d++)
            {
                var day = first.AddDays(d);
                g.DrawRectangle(Pens.LightGray, chartLeft + d * unit, area.Top, unit, hh);
                if (day.Day == 1 || d == 0 || day.DayOfWeek == (DayOfWeek)(int)Chart.FirstWeekDay) g.DrawString(day.ToString("MM.dd"), font, Brushes.Black, chartLeft + d * unit + 1, area.Top + 2);
            }
            int y = area.Top + hh;
            foreach (var it in Items.Visible().Skip(top))
            {
                if (y > area.Bottom) break;
                bool sel = Items.selected.Contains(it.Handle);
                if (sel) using (var b = new SolidBrush(SelBackColor)) g.FillRectangle(b, area.Left, y, chartLeft - area.Left, rh);
                x = area.Left;
                foreach (var c in cols)
                {
                    var v = it.Cells.TryGetValue(c.Index, out var o) ? Convert.ToString(o) : "";
                    // This stub strips the tags from HTML cells and draws them as plain text,
                    // where the exontrol control renders the HTML formatting.
                    if (it.Formats.TryGetValue(c.Index, out var f) && f == ValueFormatEnum.exHTML) v = System.Text.RegularExpressions.Regex.Replace(v, "<[^>]+>", "");
                    int indent = c.Index == TreeColumnIndex ? Items.Depth(it) * 12 : 0;
                    g.DrawString(v, font, sel ? Brushes.White : Brushes.Black, new RectangleF(x + 2 + indent, y + 2, c.Width - 4 - indent, rh - 2));
                    if (DrawGridLines != GridLinesEnum.exNoLines) using (var p = new Pen(GridLineColor)) g.DrawLine(p, x, y + rh, x + c.Width, y + rh);
                    x += c.Width;
                }
                var state = g.Save(); g.IntersectClip(Rectangle.FromLTRB(chartLeft, area.Top, area.Right, area.Bottom)); // a bar begun before the first day shown stays off the columns
                foreach (var b in it.Bars)
                {
                    var kind = Chart.Bars.Get(b.Name);
                    int bx = chartLeft + (int)((b.Start.Date - first).TotalDays * unit), bw = BarWidth(b, unit);
                    var color = b.Props.TryGetValue(ItemBarPropertyEnum.exBarColor, out var bc) && bc != null ? ToColor(bc) : (kind.StartColor.IsEmpty ? kind.Color : kind.StartColor);
                    using (var br = new SolidBrush(color)) g.FillRectangle(br, bx, y + 3, bw, rh - 6);
                    // exBarPercent (a fraction): a bar named "A%B" draws that share of it as a strip in kind B's colour
                    var pct = Percent(b);
                    if (pct > 0 && b.Name.Contains("%")) using (var pb = new SolidBrush(Chart.Bars.Get(b.Name.Split('%')[1]).Color)) g.FillRectangle(pb, bx, y + rh / 2 - 2, (int)(bw * Math.Min(1, pct)), 4);
                    var text = BarText(b);
                    if (text != "") g.DrawString(text, font, Brushes.Black, bx + bw + 2, y + 2);
                }
                g.Restore(state);
                y += rh;
            }
            var now = chartLeft + (int)((DateTime.Now - first).TotalDays * unit);
            if (now >= chartLeft) using (var p = new Pen(Chart.MarkNowColor, Chart.MarkNowWidth)) g.DrawLine(p, now, area.Top, now, y);
        }
        // Colours are OLE colours, which have no alpha: a Color's alpha is ignored (a stored 0 is black).
        static Color ToColor(object v) => v is Color c ? Color.FromArgb(255, c) : v is int i ? Color.FromArgb(i & 0xFF, (i >> 8) & 0xFF, (i >> 16) & 0xFF) : v is uint u ? Color.FromArgb((int)(u & 0xFF), (int)((u >> 8) & 0xFF), (int)((u >> 16) & 0xFF)) : Color.SteelBlue;
    }
}

namespace exontrol.EXPRINTLib
{
    /// <summary>Prints a gantt control: Preview opens a window with its drawing, as the reports' preview does (Escape closes it; no printer needed),
    /// the chart from StartPrintDate to EndPrintDate (where not set, as wide as the control) and every visible row.</summary>
    public class exprint
    {
        /// <summary>
        /// This stub's Preview stores Options but never reads it, whereas the exprint component
        /// applies these settings to the printout.
        /// </summary>
        public string Options { get; set; }
        public object PrintExt { get; set; }
        public void Preview()
        {
            var gantt = (exontrol.EXG2ANTTLib.exg2antt)PrintExt;
            var c = gantt.Chart; bool range = DateTime.TryParse(Convert.ToString(c.StartPrintDate), out var start) & DateTime.TryParse(Convert.ToString(c.EndPrintDate), out var end);
            var bmp = new Bitmap(Math.Max(1, range ? gantt.ListWidth + ((end.Date - start.Date).Days + 1) * gantt.DayWidth : gantt.Width), Math.Max(gantt.Height, gantt.HeaderHeight + gantt.Items.Visible().Count() * gantt.RowHeight + 1));
            using (var g = Graphics.FromImage(bmp)) { g.Clear(Color.White); gantt.Render(g, new Rectangle(Point.Empty, bmp.Size), range ? start.Date : null); }
            using (var f = new Form { Text = "Print Preview", Width = 800, Height = 600, KeyPreview = true, AutoScroll = true })
            {
                f.KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) f.Close(); };
                f.Controls.Add(new PictureBox { Image = bmp, SizeMode = PictureBoxSizeMode.AutoSize });
                f.ShowDialog();
            }
        }
    }
}
