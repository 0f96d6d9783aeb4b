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
        /// <summary>For each line, the texts of the controls it was made from (what a delimited export writes).</summary>
        public List<string[]> Cells = new List<string[]>();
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

        /// <summary>The pages' lines, pages separated by pageDelimiter; with a textDelimiter each line is its cells joined by it.</summary>
        internal string Join(string pageDelimiter, string textDelimiter = null)
        {
            return string.Join(pageDelimiter, Pages.Cast<Page>().Select(p => string.Join(Environment.NewLine,
                string.IsNullOrEmpty(textDelimiter) ? p.Lines : p.Cells.Select(c => string.Join(textDelimiter, c))) + Environment.NewLine));
        }
    }
}

namespace DataDynamics.ActiveReports.Export.Text
{
    // Stand-in for the report engine's text export (DataDynamics.ActiveReports.Export.Text.TextExport), which no registry serves.
    public class TextExport
    {
        public TextExport() { PageDelimiter = "\f"; Encoding = new System.Text.UTF8Encoding(false); }
        public string PageDelimiter { get; set; }
        /// <summary>When set, each line is written as its fields separated by this text instead of laid out in columns.</summary>
        public string TextDelimiter { get; set; }
        public System.Text.Encoding Encoding { get; set; }
        public void Export(DataDynamics.ActiveReports.Document.Document document, string filePath)
        {
            System.IO.File.WriteAllText(filePath, document.Join(PageDelimiter, TextDelimiter), Encoding);
        }
    }
}
