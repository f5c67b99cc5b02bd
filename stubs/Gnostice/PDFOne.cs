// Stand-in for Gnostice PDFOne .NET (Gnostice.PDFOne): load, merge, attach files to and save PDF
// documents, done with the served PDFsharp package. The licence key the callers pass is kept
// and not checked.
using System;
using System.Collections.Generic;
using System.IO;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

namespace Gnostice.PDFOne
{
    public enum PDFFileAttachmentIcon { Graph, Paperclip, PushPin, Tag }

    /// <summary>A file to embed in the document.</summary>
    public class PDFFileAttachmentAnnot
    {
        public PDFFileAttachmentAnnot(string fileName, bool embedAsStream, bool compress, PDFFileAttachmentIcon icon)
        { FileName = fileName; Icon = icon; }
        public string FileName { get; }
        public PDFFileAttachmentIcon Icon { get; }
    }

    public class PDFDocument : IDisposable
    {
        PdfDocument doc = new PdfDocument();
        readonly List<PDFFileAttachmentAnnot> annots = new List<PDFFileAttachmentAnnot>();
        public PDFDocument(string licenseKey) { LicenseKey = licenseKey; }
        public string LicenseKey { get; }
        public void Load(string fileName) { doc = PdfReader.Open(fileName, PdfDocumentOpenMode.Import); annots.Clear(); }
        /// <summary>Appends the pages of another document.</summary>
        public void Merge(PDFDocument other)
        {
            var w = Copy(doc);
            foreach (var p in other.doc.Pages) w.AddPage(p);
            var ms = new MemoryStream(); w.Save(ms, false); ms.Position = 0;
            doc = PdfReader.Open(ms, PdfDocumentOpenMode.Import);
        }
        /// <summary>A new writable document holding the pages of d.</summary>
        static PdfDocument Copy(PdfDocument d)
        {
            var w = new PdfDocument();
            foreach (var p in d.Pages) w.AddPage(p);
            return w;
        }
        public void AddAnnot(PDFFileAttachmentAnnot annot) => annots.Add(annot);
        public void Save(string fileName) { using (var f = File.Create(fileName)) Save(f); }
        public void Save(Stream stream)
        {
            var w = Copy(doc);
            if (w.PageCount == 0) w.AddPage();
            foreach (var a in annots)
                using (var fs = File.OpenRead(a.FileName)) w.AddEmbeddedFile(Path.GetFileName(a.FileName), fs);
            w.Save(stream, false);
        }
        public void Close() { doc = new PdfDocument(); annots.Clear(); }
        public void Dispose() => Close();
    }
}
