// Stand-in for the printing library (DevExpress.XtraPrinting): a printing system holds a document of
// text lines built from a component; it exports them as a plain PDF, shows them in a preview window
// or prints them with System.Drawing.Printing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace DevExpress.XtraPrinting
{
    /// <summary>Something a link can print.</summary>
    public interface IPrintable { }

    public class PrintingSystem : IDisposable
    {
        /// <summary>The document: one string per printed line.</summary>
        public List<string> Lines { get; } = new List<string>();
        public void ExportToPdf(string fileName) { using (var f = File.Create(fileName)) ExportToPdf(f); }
        /// <summary>
        /// In this stub the PDF holds only the document's lines as plain Helvetica text written by
        /// SimplePdf, unlike DevExpress, which exports the laid-out pages with their fonts,
        /// positions and graphics.
        /// </summary>
        public void ExportToPdf(Stream stream) => SimplePdf.Write(stream, Lines);
        public void ExportToHtml(Stream stream)
        {
            // In this stub the HTML is the lines joined by newlines, HTML-encoded, inside a single
            // pre element, unlike DevExpress, which exports the formatted document layout.
            var html = "<html><body><pre>" + System.Net.WebUtility.HtmlEncode(string.Join("\n", Lines)) + "</pre></body></html>";
            var b = Encoding.UTF8.GetBytes(html); stream.Write(b, 0, b.Length);
        }
        /// <summary>
        /// In this stub the preview is a modal window with a read-only monospace text box of the
        /// lines, closed by Escape, unlike DevExpress, which opens a print preview form showing the
        /// rendered pages with its preview toolbar.
        /// </summary>
        public void ShowPreviewDialog() => Preview.Show(Lines, true);
        void Print()
        {
            int i = 0;
            using (var pd = new PrintDocument())
            {
                pd.PrintPage += (s, e) =>
                {
                    float y = e.MarginBounds.Top; var f = SystemFonts.DefaultFont;
                    // Each page draws lines in the default system font from the top margin down,
                    // stopping before the bottom margin; the shared index i carries on to the next
                    // page.
                    while (i < Lines.Count && y + f.Height < e.MarginBounds.Bottom) { e.Graphics.DrawString(Lines[i++], f, Brushes.Black, e.MarginBounds.Left, y); y += f.Height; }
                    e.HasMorePages = i < Lines.Count;
                };
                pd.Print();
            }
        }
        public bool PrintDlg()
        {
            using (var dlg = new PrintDialog())
                if (dlg.ShowDialog() == DialogResult.OK) { Print(); return true; }
            return false;
        }
        public void Dispose() { }
    }

    public class PageHeaderFooter
    {
        public PageHeaderArea Header { get; } = new PageHeaderArea();
        public PageHeaderArea Footer { get; } = new PageHeaderArea();
    }
    public class PageHeaderArea
    {
        public List<string> Content { get; } = new List<string>();
    }

    /// <summary>Prints a component (a grid, a workbook, a list of rows) through a printing system.</summary>
    public class PrintableComponentLink : IDisposable
    {
        public PrintableComponentLink() : this(new PrintingSystem()) { }
        public PrintableComponentLink(PrintingSystem ps) { PrintingSystem = ps; }
        public PrintingSystem PrintingSystem { get; set; }
        public object Component { get; set; }
        public object PageHeaderFooter { get; set; } = new PageHeaderFooter();
        /// <summary>Builds the document: header line, the component's rows, footer line.</summary>
        public void CreateDocument()
        {
            var lines = PrintingSystem.Lines; lines.Clear();
            var hf = PageHeaderFooter as PageHeaderFooter;
            if (hf != null && hf.Header.Content.Count > 0) lines.Add(string.Join("    ", hf.Header.Content));
            lines.AddRange(TextOf(Component));
            if (hf != null && hf.Footer.Content.Count > 0) lines.Add(string.Join("    ", hf.Footer.Content));
        }
        internal static IEnumerable<string> TextOf(object component)
        {
            switch (component)
            {
                case null: return new string[0];
                case string s: return s.Split('\n');
                case System.Data.DataTable t: return t.Rows.Cast<System.Data.DataRow>().Select(r => string.Join("\t", r.ItemArray));
                case DevExpress.Spreadsheet.Workbook wb: return wb.ToTextLines();
                case IEnumerable e: return Rows(e);
            }
            // a control bound to rows (a grid): print its data source
            var ds = component.GetType().GetProperty("DataSource")?.GetValue(component, null);
            return ds is IEnumerable rows && !(ds is string) ? Rows(rows) : new[] { component.ToString() };
        }
        /// <summary>One line per row: the row's simple property values, separated by tabs.</summary>
        static IEnumerable<string> Rows(IEnumerable rows)
        {
            foreach (var row in rows)
            {
                if (row == null || row is string || row.GetType().IsPrimitive) { yield return Convert.ToString(row); continue; }
                var props = System.ComponentModel.TypeDescriptor.GetProperties(row).Cast<System.ComponentModel.PropertyDescriptor>()
                    .Where(p => p.PropertyType.IsPrimitive || p.PropertyType == typeof(string) || p.PropertyType == typeof(decimal) || p.PropertyType == typeof(DateTime) || p.PropertyType.IsEnum);
                yield return string.Join("\t", props.Select(p => { try { return Convert.ToString(p.GetValue(row)); } catch (Exception) { return ""; } }));
            }
        }
        public void ShowPreviewDialog() { if (PrintingSystem.Lines.Count == 0) CreateDocument(); PrintingSystem.ShowPreviewDialog(); }
        public void PrintDlg() { if (PrintingSystem.Lines.Count == 0) CreateDocument(); PrintingSystem.PrintDlg(); }
        public void Dispose() { }
    }

    /// <summary>A window listing the document's lines; Escape closes it.</summary>
    internal static class Preview
    {
        public static void Show(IList<string> lines, bool modal)
        {
            var f = new Form { Text = "Print Preview", Width = 800, Height = 600, KeyPreview = true };
            f.KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) f.Close(); };
            f.Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 9), Text = string.Join(Environment.NewLine, lines) });
            if (modal) f.ShowDialog(); else f.Show();
        }
    }

    /// <summary>Writes lines of text as a plain PDF (Helvetica, A4, 60 lines a page).</summary>
    public static class SimplePdf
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
        /// <summary>A line cut at spaces into pieces the page width holds (100 characters of 9 pt Helvetica).</summary>
        static IEnumerable<string> Wrap(string l)
        {
            while (l.Length > 100)
            {
                int cut = l.LastIndexOf(' ', 100);
                if (cut <= 0) cut = 100;
                yield return l.Substring(0, cut);
                l = l.Substring(cut).TrimStart();
            }
            yield return l;
        }
        public static void Write(string path, IEnumerable<string> lines) { using (var f = File.Create(path)) Write(f, lines); }
        public static void Write(Stream f, IEnumerable<string> lineSeq)
        {
            var lines = lineSeq.SelectMany(l => (l ?? "").Replace("\r", "").Split('\n')).SelectMany(Wrap).ToList();
            var enc = Encoding.GetEncoding(28591);
            var objs = new List<string> { "<< /Type /Catalog /Pages 2 0 R >>", null, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding << /Type /Encoding /BaseEncoding /WinAnsiEncoding /Differences [129 /Ohungarumlaut 141 /ohungarumlaut 143 /Uhungarumlaut 144 /uhungarumlaut] >> >>" };
            var pages = new List<int>();
            const int perPage = 60;
            int pageCount = Math.Max(1, (lines.Count + perPage - 1) / perPage);
            for (int p = 0; p < pageCount; p++)
            {
                var sb = new StringBuilder("BT /F1 9 Tf 40 800 Td 12 TL\n");
                foreach (var l in lines.Skip(p * perPage).Take(perPage))
                    sb.Append('(').Append(PdfText(l)).Append(") Tj T*\n");
                sb.Append("ET");
                var content = sb.ToString();
                objs.Add("<< /Length " + enc.GetByteCount(content) + " >>\nstream\n" + content + "\nendstream");
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " + objs.Count + " 0 R >>");
                pages.Add(objs.Count);
            }
            objs[1] = "<< /Type /Pages /Kids [" + string.Join(" ", pages.Select(n => n + " 0 R")) + "] /Count " + pages.Count + " >>";
            var ms = new MemoryStream();
            var offsets = new List<long>();
            void W(string s) { var b = enc.GetBytes(s); ms.Write(b, 0, b.Length); }
            W("%PDF-1.4\n");
            for (int i = 0; i < objs.Count; i++) { offsets.Add(ms.Position); W((i + 1) + " 0 obj\n" + objs[i] + "\nendobj\n"); }
            long xref = ms.Position;
            W("xref\n0 " + (objs.Count + 1) + "\n0000000000 65535 f \n");
            foreach (var o in offsets) W(o.ToString("D10") + " 00000 n \n");
            W("trailer\n<< /Size " + (objs.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + xref + "\n%%EOF\n");
            ms.Position = 0; ms.CopyTo(f);
        }
    }
}
