// Stand-in for the report engine's document (DataDynamics.ActiveReports.Document), which no registry serves:
// pages of text lines; printing spools the pages as text to a file, the stand-in's printer.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;

namespace DataDynamics.ActiveReports.Document
{
    public class Page
    {
        public List<string> Lines = new List<string>();
    }

    public class PagesCollection : CollectionBase
    {
        public event EventHandler PageAdded;
        public event EventHandler Changed;
        public Page this[int index] { get { return (Page)List[index]; } }
        public void Add(Page page) { List.Add(page); }
        protected override void OnInsertComplete(int index, object value)
        {
            PageAdded?.Invoke(this, EventArgs.Empty);
            Changed?.Invoke(this, EventArgs.Empty);
        }
        protected override void OnClearComplete() { Changed?.Invoke(this, EventArgs.Empty); }
        protected override void OnRemoveComplete(int index, object value) { Changed?.Invoke(this, EventArgs.Empty); }
    }

    public class Document : Component
    {
        public Document() : this("ARDocument") { }
        public Document(string name) { Name = name; Pages = new PagesCollection(); }
        public string Name { get; set; }
        public PagesCollection Pages { get; private set; }
        public bool CacheToDisk { get; set; }
        public string LastPrintFile { get; private set; }

        /// <summary>Sends the pages to the printer: here a spool file of text under the temp folder; no dialog is shown.</summary>
        public void Print(bool showPrintDialog, bool showPrintProgressDialog, bool usePrintingThread)
        {
            string dir = Path.Combine(Path.GetTempPath(), "ActiveReports-print");
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, (Name ?? "ARDocument") + "-" + DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") + ".txt");
            File.WriteAllText(file, Join("\f"));
            LastPrintFile = file;
        }

        internal string Join(string delimiter)
        {
            return string.Join(delimiter, Pages.Cast<Page>().Select(p => string.Join(Environment.NewLine, p.Lines) + Environment.NewLine));
        }
    }
}

namespace DataDynamics.ActiveReports.Export.Text
{
    // Stand-in for the report engine's text export (DataDynamics.ActiveReports.Export.Text.TextExport), which no registry serves.
    public class TextExport
    {
        public TextExport() { PageDelimiter = "\f"; }
        public string PageDelimiter { get; set; }
        public void Export(DataDynamics.ActiveReports.Document.Document document, string filePath)
        {
            System.IO.File.WriteAllText(filePath, document.Join(PageDelimiter), new System.Text.UTF8Encoding(false));
        }
    }
}
