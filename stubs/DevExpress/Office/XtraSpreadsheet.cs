// Stand-in for the spreadsheet control (DevExpress.XtraSpreadsheet): a Windows Forms control showing a
// workbook (DevExpress.Spreadsheet.Workbook) as a plain grid of the sheet whose tab (below it) is
// chosen; commands are made by a replaceable command factory service.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.Spreadsheet;
using DevExpress.XtraSpreadsheet.Commands;
using DevExpress.XtraSpreadsheet.Services;

namespace DevExpress.XtraSpreadsheet
{
    public interface ISpreadsheetControl
    {
        IWorkbook Document { get; }
    }

    public class SpreadsheetCellEventArgs : EventArgs
    {
        public SpreadsheetCellEventArgs(Cell cell) { Cell = cell; }
        public Cell Cell { get; }
        public Worksheet Worksheet => Cell.Worksheet;
        public int RowIndex => Cell.RowIndex;
        public int ColumnIndex => Cell.ColumnIndex;
        public CellValue Value => Cell.Value;
    }
    public delegate void SpreadsheetCellEventHandler(object sender, SpreadsheetCellEventArgs e);

    public class SpreadsheetControl : Control, ISpreadsheetControl
    {
        readonly Workbook book = new Workbook();
        readonly Dictionary<Type, object> services = new Dictionary<Type, object>();
        readonly TextBox editor = new TextBox { Visible = false };
        readonly TabControl tabs = new TabControl { Dock = DockStyle.Bottom, Height = 24, Alignment = TabAlignment.Bottom };
        int activeRow, activeCol;
        const int W = 80, H = 20;

        public SpreadsheetControl()
        {
            services[typeof(ISpreadsheetCommandFactoryService)] = new SpreadsheetCommandFactoryService(this);
            book.DocumentLoaded += (s, e) => { ShowTabs(); Invalidate(); };
            book.Calculated += (s, e) => Invalidate();
            Controls.Add(editor);
            Controls.Add(tabs);
            ShowTabs();
            tabs.Deselecting += (s, e) => CommitEdit();
            tabs.SelectedIndexChanged += (s, e) => Invalidate();
            editor.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) CommitEdit(); };
            DoubleBuffered = true;
        }
        public IWorkbook Document => book;
        Worksheet ActiveWorksheet => tabs.SelectedIndex >= 0 && tabs.SelectedIndex < book.Worksheets.Count ? book.Worksheets[tabs.SelectedIndex] : null;
        Cell ActiveCell => ActiveWorksheet.Cells[activeRow, activeCol];
        public event SpreadsheetCellEventHandler CellValueChanged;

        public T GetService<T>() where T : class => services.TryGetValue(typeof(T), out var s) ? (T)s : null;
        public void ReplaceService<T>(T service) where T : class => services[typeof(T)] = service;

        public bool LoadDocument(string fileName, DevExpress.Spreadsheet.DocumentFormat format) => book.LoadDocument(fileName, format);
        public bool LoadDocument(Stream stream, DevExpress.Spreadsheet.DocumentFormat format) => book.LoadDocument(stream, format);
        public void SaveDocument(string fileName, DevExpress.Spreadsheet.DocumentFormat format) => book.SaveDocument(fileName, format);
        public void SaveDocument(Stream stream, DevExpress.Spreadsheet.DocumentFormat format) => book.SaveDocument(stream, format);

        /// <summary>A tab per sheet of the workbook, the first one chosen.</summary>
        void ShowTabs() { tabs.TabPages.Clear(); foreach (var ws in book.Worksheets) tabs.TabPages.Add(ws.Name); }

        void CommitEdit()
        {
            if (!editor.Visible) return;
            editor.Visible = false;
            var c = ActiveCell;
            if (editor.Text.StartsWith("=")) c.Formula = editor.Text;
            else if (double.TryParse(editor.Text, out var d)) c.SetValue(d);
            else c.SetValue(editor.Text);
            CellValueChanged?.Invoke(this, new SpreadsheetCellEventArgs(c));
            Invalidate();
        }
        /// <summary>Ctrl+S runs the save command the command factory service gives (callers may replace the service).</summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Control && e.KeyCode == Keys.S) { CommitEdit(); GetService<ISpreadsheetCommandFactoryService>()?.CreateCommand(SpreadsheetCommandId.FileSave)?.Execute(); }
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            CommitEdit();
            activeRow = e.Y / H; activeCol = e.X / W;
            Invalidate();
        }
        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            var c = ActiveCell;
            editor.Text = c.Formula != "" ? c.Formula : c.Value.ToString();
            editor.SetBounds(activeCol * W, activeRow * H, W, H);
            editor.Visible = true; editor.Focus();
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var ws = ActiveWorksheet; if (ws == null) return;
            for (int r = 0; r * H < Height; r++)
                for (int c = 0; c * W < Width; c++)
                {
                    var rect = new Rectangle(c * W, r * H, W, H);
                    e.Graphics.DrawRectangle(r == activeRow && c == activeCol ? Pens.Black : Pens.LightGray, rect);
                    var text = ws.Cells[r, c].DisplayText;
                    if (text != "") e.Graphics.DrawString(text, Font, Brushes.Black, rect);
                }
        }
    }
}

namespace DevExpress.XtraSpreadsheet.Commands
{
    public enum SpreadsheetCommandId { None, FileSave }

    public abstract class SpreadsheetCommand
    {
        protected SpreadsheetCommand(ISpreadsheetControl control) { Control = control; }
        public ISpreadsheetControl Control { get; }
        public abstract SpreadsheetCommandId Id { get; }
        public abstract void Execute();
    }
    /// <summary>Saves the document to the file it was last saved to (or asks for one).</summary>
    public class SaveDocumentCommand : SpreadsheetCommand
    {
        public SaveDocumentCommand(ISpreadsheetControl control) : base(control) { }
        public override SpreadsheetCommandId Id => SpreadsheetCommandId.FileSave;
        /// <summary>
        /// This stub always asks for a file name, unlike the library's save command, which saves
        /// straight to the document's current file when it has one.
        /// </summary>
        public override void Execute()
        {
            using (var dlg = new SaveFileDialog { Filter = "Excel (*.xlsx)|*.xlsx" })
                if (dlg.ShowDialog() == DialogResult.OK) Control.Document.SaveDocument(dlg.FileName, DevExpress.Spreadsheet.DocumentFormat.OpenXml);
        }
    }
}

namespace DevExpress.XtraSpreadsheet.Services
{
    public interface ISpreadsheetCommandFactoryService
    {
        SpreadsheetCommand CreateCommand(SpreadsheetCommandId id);
    }
    internal class SpreadsheetCommandFactoryService : ISpreadsheetCommandFactoryService
    {
        readonly ISpreadsheetControl control;
        public SpreadsheetCommandFactoryService(ISpreadsheetControl control) { this.control = control; }
        /// <summary>
        /// Only FileSave gives a command in this stub and every other id gives null, whereas the
        /// library's factory creates a command for each command id.
        /// </summary>
        public SpreadsheetCommand CreateCommand(SpreadsheetCommandId id) => id == SpreadsheetCommandId.FileSave ? new SaveDocumentCommand(control) : null;
    }
    /// <summary>Base for a factory that wraps another one and changes some of its commands.</summary>
    public class SpreadsheetCommandFactoryServiceWrapper : ISpreadsheetCommandFactoryService
    {
        public SpreadsheetCommandFactoryServiceWrapper(ISpreadsheetCommandFactoryService service) { Service = service; }
        public ISpreadsheetCommandFactoryService Service { get; }
        public virtual SpreadsheetCommand CreateCommand(SpreadsheetCommandId id) => Service?.CreateCommand(id);
    }
}
