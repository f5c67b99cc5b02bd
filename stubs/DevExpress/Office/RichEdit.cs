// Stand-in for the rich text editor (DevExpress.XtraRichEdit, DevExpress.XtraRichEdit.API.Native): the
// control wraps a Windows Forms RichTextBox; its document is plain text in which a field stands as
// "{CODE}" (e.g. "{DOCVARIABLE Contracts.Partner}"), read from and written to RTF \field groups.
// Documents load and save as RTF, plain text, HTML (text only) and .docx (DocumentFormat.OpenXml);
// ExportToPdf writes the text as a plain PDF.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.XtraRichEdit.API.Native;

namespace DevExpress.XtraRichEdit
{
    public enum DocumentFormat { Undefined, PlainText, Rtf, Html, OpenXml, Mht, WordML, OpenDocument, Doc, ePub }

    public class MailMergeOptions
    {
        /// <summary>The records MERGEFIELD fields take their values from.</summary>
        public object DataSource { get; set; }
        public string DataMember { get; set; }
    }
    public class RichEditControlOptions
    {
        public MailMergeOptions MailMerge { get; } = new MailMergeOptions();
    }

    public class RichEditControl : Control
    {
        /// <summary>
        /// The control edits plain text in a Windows Forms RichTextBox, so fonts, colors, tables
        /// and pictures are not kept, unlike the DevExpress RichEditControl, which draws and keeps
        /// a formatted document itself.
        /// </summary>
        readonly RichTextBox box = new RichTextBox { Dock = DockStyle.Fill, DetectUrls = false };
        int updating; bool syncing;

        public RichEditControl()
        {
            Document = new Document(this);
            Controls.Add(box);
            box.TextChanged += (s, e) => { if (!syncing) { Document.SetTextSilently(box.Text); ContentChanged?.Invoke(this, EventArgs.Empty); } };
        }
        public Document Document { get; }
        public RichEditControlOptions Options { get; } = new RichEditControlOptions();
        public event EventHandler ContentChanged;
        public override string Text { get => Document.Text; set => Document.Text = value; }
        public string RtfText { get => Document.RtfText; set => Document.RtfText = value; }
        public string HtmlText { get => Document.HtmlText; set => Document.HtmlText = value; }
        internal int Caret => box.SelectionStart;
        public void BeginUpdate() => updating++;
        public void EndUpdate() { if (updating > 0) updating--; Refresh(); }
        /// <summary>
        /// Empty in this stub; the DevExpress control refreshes the state of its toolbar and ribbon
        /// commands here.
        /// </summary>
        public void UpdateCommandUI() { }
        public override void Refresh() { DocumentChanged(); base.Refresh(); }
        internal void DocumentChanged()
        {
            if (updating > 0 || box.Text == Document.Text) return;
            syncing = true; try { box.Text = Document.Text; } finally { syncing = false; }
            ContentChanged?.Invoke(this, EventArgs.Empty);
        }
        public bool LoadDocument(string fileName) => LoadDocument(fileName, FormatOf(fileName));
        public bool LoadDocument(string fileName, DocumentFormat format) { using (var f = File.OpenRead(fileName)) return LoadDocument(f, format); }
        public bool LoadDocument(Stream stream, DocumentFormat format) { Document.LoadDocument(stream, format); return true; }
        public void SaveDocument(string fileName, DocumentFormat format) { using (var f = File.Create(fileName)) SaveDocument(f, format); }
        public void SaveDocument(Stream stream, DocumentFormat format) => Document.SaveDocument(stream, format);
        public void ExportToPdf(string fileName) { using (var f = File.Create(fileName)) ExportToPdf(f); }
        /// <summary>
        /// The PDF gets only the text lines in one plain layout, unlike DevExpress, which exports
        /// the formatted document.
        /// </summary>
        public void ExportToPdf(Stream stream) => DevExpress.XtraPrinting.SimplePdf.Write(stream, Document.MergedText().Split('\n'));
        internal static DocumentFormat FormatOf(string fileName)
        {
            switch (Path.GetExtension(fileName ?? "").ToLowerInvariant())
            {
                // A .doc name is read as RTF in this stub, whereas DevExpress maps it to
                // DocumentFormat.Doc, the binary Word format.
                case ".rtf": case ".doc": return DocumentFormat.Rtf;
                case ".docx": return DocumentFormat.OpenXml;
                case ".htm": case ".html": return DocumentFormat.Html;
                case ".xml": return DocumentFormat.WordML;
                default: return DocumentFormat.PlainText;
            }
        }
    }
}

namespace DevExpress.XtraRichEdit.API.Native
{
    /// <summary>An offset into the document's text.</summary>
    public class DocumentPosition
    {
        internal DocumentPosition(int offset) { Offset = offset; }
        internal int Offset { get; }
        public override string ToString() => Offset.ToString();
    }
    public class DocumentRange
    {
        internal DocumentRange(int start, int length) { Start = new DocumentPosition(start); Length = length; }
        public DocumentPosition Start { get; }
        public int Length { get; }
    }

    /// <summary>A field of the document: "{CODE}" in its text.</summary>
    public class Field
    {
        internal Field(int start, int length) { Range = new DocumentRange(start, length); CodeRange = new DocumentRange(start + 1, length - 2); }
        public DocumentRange Range { get; }
        public DocumentRange CodeRange { get; }
        /// <summary>
        /// Setting ShowCodes changes nothing here, because the text always holds "{CODE}"; in
        /// DevExpress it switches the field between showing its code and its result.
        /// </summary>
        public bool ShowCodes { get; set; } = true;
    }

    /// <summary>The document's fields in text order; always read from the current text.</summary>
    public class FieldCollection : IEnumerable<Field>
    {
        internal static readonly Regex Pattern = new Regex(@"\{(?<code>[A-Z]+(?: [^{}]*)?)\}");
        readonly SubDocument doc;
        internal FieldCollection(SubDocument doc) { this.doc = doc; }
        List<Field> Scan() => Pattern.Matches(doc.text).Cast<Match>().Select(m => new Field(m.Index, m.Length)).ToList();
        public int Count => Scan().Count;
        public Field this[int index] => Scan()[index];
        /// <summary>Inserts a field with the given code at the position.</summary>
        public Field Add(DocumentPosition position, string code)
        {
            doc.InsertText(position, "{" + code.Trim() + "}");
            return Scan().First(f => f.Range.Start.Offset == position.Offset);
        }
        public IEnumerator<Field> GetEnumerator() => Scan().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A text with fields: the main document, or a part of one.</summary>
    public class SubDocument
    {
        internal string text = "";
        internal SubDocument() { Fields = new FieldCollection(this); }
        public FieldCollection Fields { get; }
        internal virtual void Changed() { }
        internal virtual void Inserted(int offset, int length) { }
        public DocumentRange Range => new DocumentRange(0, text.Length);
        public string GetText(DocumentRange range) => text.Substring(range.Start.Offset, Math.Min(range.Length, text.Length - range.Start.Offset));
        public DocumentRange InsertText(DocumentPosition pos, string s)
        {
            s = (s ?? "").Replace("\r\n", "\n");
            text = text.Insert(Math.Min(pos.Offset, text.Length), s);
            Inserted(pos.Offset, s.Length);
            Changed();
            return new DocumentRange(pos.Offset, s.Length);
        }
        public void Delete(DocumentRange range) { text = text.Remove(range.Start.Offset, Math.Min(range.Length, text.Length - range.Start.Offset)); Changed(); }
        /// <summary>
        /// Empty in this stub, so each change between BeginUpdate and EndUpdate reaches the control
        /// at once; DevExpress instead holds the changes back until EndUpdate.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() => Changed();
    }

    public class Document : SubDocument
    {
        readonly RichEditControl owner;
        int caret;
        internal Document(RichEditControl owner) { this.owner = owner; }
        /// <summary>
        /// Paragraphs are kept apart by a single "\n" here, so offsets and Text differ from
        /// DevExpress, where Document.Text separates paragraphs with "\r\n".
        /// </summary>
        public string Text { get => text; set { text = (value ?? "").Replace("\r\n", "\n"); caret = Math.Min(caret, text.Length); Changed(); } }
        internal void SetTextSilently(string t) => text = (t ?? "").Replace("\r\n", "\n");
        internal override void Changed() => owner?.DocumentChanged();
        internal override void Inserted(int offset, int length) => caret = offset + length;
        public DocumentPosition CaretPosition
        {
            get => new DocumentPosition(Math.Min(owner?.IsHandleCreated == true ? owner.Caret : caret, text.Length));
            set => caret = value.Offset;
        }
        public DocumentRange InsertHtmlText(DocumentPosition pos, string html) => InsertText(pos, html != null && html.TrimStart().StartsWith("{\\rtf") ? Rtf.ToText(html) : HtmlToText(html));
        public string RtfText { get => Rtf.FromText(text); set => Text = Rtf.ToText(value ?? ""); }
        public string HtmlText
        {
            // Gives each line as a bare <p> without styles, unlike the DevExpress HTML export of
            // the formatted document.
            get => "<html><body>" + string.Join("", text.Split('\n').Select(l => "<p>" + System.Net.WebUtility.HtmlEncode(l) + "</p>")) + "</body></html>";
            set => Text = HtmlToText(value);
        }
        static string HtmlToText(string html)
        {
            if (string.IsNullOrEmpty(html)) return "";
            // the cells of a table row are kept apart by tabs
            var s = Regex.Replace(html, @"</t[dh]>\s*(?=<t[dh][\s>])", "\t", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"<\s*(br|/p|/div|/tr|/h[1-6])\s*/?>", "\n", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"<(script|style)[^>]*>.*?</\1>", "", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            s = Regex.Replace(s, "<[^>]+>", "");
            return System.Net.WebUtility.HtmlDecode(s).Trim('\n');
        }

        /// <summary>The text with MERGEFIELD fields replaced by the first mail-merge record's values.</summary>
        internal string MergedText()
        {
            var src = owner?.Options.MailMerge.DataSource;
            object record = src is IEnumerable e && !(src is string) ? e.Cast<object>().FirstOrDefault() : src;
            if (record == null) return text;
            return FieldCollection.Pattern.Replace(text, m =>
            {
                var code = m.Groups["code"].Value;
                if (!code.StartsWith("MERGEFIELD ")) return m.Value;
                var name = code.Substring(11).Trim().Trim('"');
                var p = System.ComponentModel.TypeDescriptor.GetProperties(record)[name];
                return p == null ? m.Value : Convert.ToString(p.GetValue(record));
            });
        }

        public void LoadDocument(string fileName, DevExpress.XtraRichEdit.DocumentFormat format) { using (var f = File.OpenRead(fileName)) LoadDocument(f, format); }
        public void LoadDocument(Stream stream, DevExpress.XtraRichEdit.DocumentFormat format)
        {
            switch (format)
            {
                case DevExpress.XtraRichEdit.DocumentFormat.OpenXml:
                    using (var doc = global::DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(stream, false))
                        Text = string.Join("\n", doc.MainDocumentPart.Document.Body.Elements<global::DocumentFormat.OpenXml.Wordprocessing.Paragraph>().Select(p => p.InnerText));
                    break;
                default:
                    var content = new StreamReader(stream, Encoding.Default, true).ReadToEnd();
                    if (content.TrimStart().StartsWith("{\\rtf")) RtfText = content;
                    else if (format == DevExpress.XtraRichEdit.DocumentFormat.Html) HtmlText = content;
                    else Text = content;
                    break;
            }
        }
        public void SaveDocument(string fileName, DevExpress.XtraRichEdit.DocumentFormat format) { using (var f = File.Create(fileName)) SaveDocument(f, format); }
        public void SaveDocument(Stream stream, DevExpress.XtraRichEdit.DocumentFormat format)
        {
            switch (format)
            {
                case DevExpress.XtraRichEdit.DocumentFormat.OpenXml:
                    using (var ms = new MemoryStream())
                    {
                        using (var doc = global::DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Create(ms, global::DocumentFormat.OpenXml.WordprocessingDocumentType.Document))
                        {
                            var main = doc.AddMainDocumentPart();
                            var body = new global::DocumentFormat.OpenXml.Wordprocessing.Body();
                            foreach (var line in text.Split('\n'))
                                body.Append(new global::DocumentFormat.OpenXml.Wordprocessing.Paragraph(new global::DocumentFormat.OpenXml.Wordprocessing.Run(new global::DocumentFormat.OpenXml.Wordprocessing.Text(line) { Space = global::DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve })));
                            main.Document = new global::DocumentFormat.OpenXml.Wordprocessing.Document(body);
                        }
                        ms.Position = 0; ms.CopyTo(stream);
                    }
                    break;
                case DevExpress.XtraRichEdit.DocumentFormat.PlainText: Write(stream, text.Replace("\n", Environment.NewLine)); break;
                case DevExpress.XtraRichEdit.DocumentFormat.Html: Write(stream, HtmlText); break;
                case DevExpress.XtraRichEdit.DocumentFormat.WordML:
                    Write(stream, "<?xml version=\"1.0\" encoding=\"utf-8\"?><w:wordDocument xmlns:w=\"http://schemas.microsoft.com/office/word/2003/wordml\"><w:body>" +
                        string.Join("", text.Split('\n').Select(l => "<w:p><w:r><w:t>" + System.Security.SecurityElement.Escape(l) + "</w:t></w:r></w:p>")) + "</w:body></w:wordDocument>");
                    break;
                default: Write(stream, RtfText); break; // Rtf, Doc (Word reads RTF under a .doc name)
            }
        }
        static void Write(Stream s, string content) { var b = Encoding.UTF8.GetBytes(content); s.Write(b, 0, b.Length); }
    }

    /// <summary>Reads the text and fields out of RTF, and writes text and fields as RTF.</summary>
    internal static class Rtf
    {
        static readonly HashSet<string> skipped = new HashSet<string> { "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "listtable", "listoverridetable", "rsidtbl", "generator", "themedata", "colorschememapping", "latentstyles", "datastore", "xmlnstbl", "mmathPr", "pgdsctbl" };
        /// <summary>
        /// Keeps only the text, tabs, line breaks and fields of the RTF and drops all formatting,
        /// unlike DevExpress, which loads the formatting with the text.
        /// </summary>
        public static string ToText(string rtf)
        {
            var sb = new StringBuilder();
            int i = 0;
            Group(rtf, ref i, sb, false);
            return sb.ToString().TrimEnd('\n');
        }
        // Reads one group (after its "{"); appends its visible text. Fields become "{CODE}".
        static void Group(string s, ref int i, StringBuilder sb, bool skip)
        {
            if (i < s.Length && s[i] == '{') i++;
            int uc = 1; bool first = true;
            while (i < s.Length)
            {
                char ch = s[i];
                if (ch == '}') { i++; return; }
                if (ch == '{')
                {
                    // look at the group's first control word
                    int j = i + 1; var word = "";
                    if (j < s.Length && s[j] == '\\') { j++; if (j < s.Length && s[j] == '*') { word = "*"; } else { int st = j; while (j < s.Length && char.IsLetter(s[j])) j++; word = s.Substring(st, j - st); } }
                    if (word == "field") { Field(s, ref i, sb, skip); continue; }
                    Group(s, ref i, sb, skip || word == "*" || skipped.Contains(word));
                    continue;
                }
                if (ch == '\\')
                {
                    i++;
                    if (i >= s.Length) break;
                    char c = s[i];
                    if (!char.IsLetter(c))
                    {
                        i++;
                        if (c == '\'') { if (!skip) sb.Append(Encoding.GetEncoding(1252).GetString(new[] { byte.Parse(s.Substring(i, 2), NumberStyles.HexNumber) })); i += 2; }
                        else if (c == '~') { if (!skip) sb.Append(' '); }
                        else if (c == '*') { skip = true; }
                        else if (c == '\n' || c == '\r') { if (!skip) sb.Append('\n'); }
                        else if (!skip && (c == '\\' || c == '{' || c == '}')) sb.Append(c);
                        continue;
                    }
                    int ws = i; while (i < s.Length && char.IsLetter(s[i])) i++;
                    var w = s.Substring(ws, i - ws);
                    int ns = i; if (i < s.Length && (s[i] == '-' || char.IsDigit(s[i]))) { i++; while (i < s.Length && char.IsDigit(s[i])) i++; }
                    var num = s.Substring(ns, i - ns);
                    if (i < s.Length && s[i] == ' ') i++;
                    if (first && skipped.Contains(w)) skip = true;
                    first = false;
                    if (skip) continue;
                    switch (w)
                    {
                        case "par": case "line": sb.Append('\n'); break;
                        case "tab": sb.Append('\t'); break;
                        case "uc": uc = int.Parse(num); break;
                        case "u":
                            var n = int.Parse(num); sb.Append((char)(n < 0 ? n + 65536 : n));
                            for (int k = 0; k < uc && i < s.Length; k++) { if (s[i] == '\\' && i + 1 < s.Length && s[i + 1] == '\'') i += 4; else i++; }
                            break;
                    }
                    continue;
                }
                first = false;
                if (ch != '\r' && ch != '\n' && !skip) sb.Append(ch);
                i++;
            }
        }
        static void Field(string s, ref int i, StringBuilder sb, bool skip)
        {
            // {\field{\*\fldinst CODE}{\fldrslt RESULT}}
            i++; // '{'
            string code = null, result = null;
            while (i < s.Length && s[i] != '}')
            {
                if (s[i] == '{')
                {
                    var head = s.Substring(i, Math.Min(20, s.Length - i));
                    bool inst = head.Contains("fldinst"), rslt = head.Contains("fldrslt");
                    // read the group's text without skipping the \* destination
                    i++;
                    var g = new StringBuilder();
                    int depth = 1; int gs = i;
                    while (i < s.Length && depth > 0) { if (s[i] == '\\') { i += 2; continue; } if (s[i] == '{') depth++; else if (s[i] == '}') depth--; i++; }
                    // drop the group's leading "\*" and "\fldinst"/"\fldrslt" words, keep the rest as written
                    var inner = Regex.Replace(s.Substring(gs, i - gs - 1), @"^\s*(\\\*\s*)?\\fld(inst|rslt)\b ?", "");
                    var body = "{" + inner + "}";
                    int k = 0; Group(body, ref k, g, false);
                    if (inst) code = g.ToString().Trim(); else if (rslt) result = g.ToString();
                }
                else i++;
            }
            i++; // '}'
            if (skip) return;
            if (!string.IsNullOrEmpty(code)) sb.Append('{').Append(code).Append('}');
            else sb.Append(result);
        }

        public static string FromText(string text)
        {
            var sb = new StringBuilder("{\\rtf1\\ansi\\ansicpg1252\\deff0{\\fonttbl{\\f0 Times New Roman;}}\\uc1\\f0\\fs22 ");
            int last = 0;
            foreach (Match m in FieldCollection.Pattern.Matches(text))
            {
                Escape(sb, text.Substring(last, m.Index - last));
                sb.Append("{\\field{\\*\\fldinst ");
                Escape(sb, m.Groups["code"].Value);
                sb.Append("}{\\fldrslt }}");
                last = m.Index + m.Length;
            }
            Escape(sb, text.Substring(last));
            return sb.Append('}').ToString();
        }
        static void Escape(StringBuilder sb, string s)
        {
            foreach (var c in s)
            {
                if (c == '\n') sb.Append("\\par\n");
                else if (c == '\t') sb.Append("\\tab ");
                else if (c == '\\' || c == '{' || c == '}') sb.Append('\\').Append(c);
                else if (c > 127) sb.Append("\\u").Append((int)(short)c).Append('?');
                else sb.Append(c);
            }
        }
    }
}
