// Stand-in for the report engine's report class (DataDynamics.ActiveReports.ActiveReport3), which no registry serves:
// lays data rows out as text lines on pages of a Document.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Text;

namespace DataDynamics.ActiveReports
{
    [Designer(typeof(Design.ReportDesigner), typeof(System.ComponentModel.Design.IRootDesigner))]
    public class ActiveReport3 : Component
    {
        public class FetchEventArgs : EventArgs { public bool EOF; }
        public delegate void FetchEventHandler(object sender, FetchEventArgs eArgs);

        public event EventHandler ReportStart;
        public event EventHandler ReportEnd;
        public event FetchEventHandler FetchData;

        public ActiveReport3()
        {
            Sections = new SectionCollection();
            Sections.Add(new PageHeader { Name = "PageHeader" });
            Sections.Add(new Detail { Name = "Detail" });
            Sections.Add(new PageFooter { Name = "PageFooter" });
            Document = new Document.Document();
            Fields = new FieldCollection();
            LinesPerPage = 40;
        }

        public SectionCollection Sections { get; private set; }
        public PageHeader PageHeader { get { return Sections.OfType<PageHeader>().FirstOrDefault(); } }
        public Detail Detail { get { return Sections.OfType<Detail>().FirstOrDefault(); } }
        public PageFooter PageFooter { get { return Sections.OfType<PageFooter>().FirstOrDefault(); } }
        public object DataSource { get; set; }
        public Document.Document Document { get; private set; }
        public float PrintWidth { get; set; }
        /// <summary>
        /// Page length here is a count of text lines, 40 from the constructor. ActiveReports has no
        /// such count and sizes its pages from the report's page settings.
        /// </summary>
        public int LinesPerPage { get; set; }
        public FieldCollection Fields { get; private set; }

        public void Run() { Run(false); }

        /// <summary>
        /// Raises only ReportStart, FetchData and ReportEnd. ActiveReports also raises
        /// DataInitialize, NoData, PageStart, PageEnd and each section's Format event, none of
        /// which this stub declares.
        /// </summary>
        public void Run(bool syncDocument)
        {
            Document.Pages.Clear();
            ReportStart?.Invoke(this, EventArgs.Empty);
            var reportHeader = Sections.OfType<ReportHeader>().FirstOrDefault();
            var reportFooter = Sections.OfType<ReportFooter>().FirstOrDefault();
            var groupHeader = Sections.OfType<GroupHeader>().FirstOrDefault();
            var groupFooter = Sections.OfType<GroupFooter>().FirstOrDefault();
            var header = PageHeader; var footer = PageFooter;
            var lines = new List<Row>();               // body lines of the page being filled
            Func<int> room = () => Math.Max(1, LinesPerPage - Render(header).Count - Render(footer).Count
                - (Document.Pages.Count == 0 ? Render(reportHeader).Count : 0));
            Action flush = () =>
            {
                var page = new Document.Page();
                var rows = (Document.Pages.Count == 0 ? Render(reportHeader) : new List<Row>()).Concat(Render(header)).Concat(lines).Concat(Render(footer));
                foreach (var row in rows) { page.Lines.Add(row.Text); page.Cells.Add(row.Cells); }
                Document.Pages.Add(page);
                lines = new List<Row>();
            };
            Action<List<Row>> put = block =>
            {
                foreach (var l in block) { if (lines.Count >= room()) flush(); lines.Add(l); }
            };
            object group = null; bool first = true;
            foreach (var row in Rows())
            {
                if (groupHeader != null && !string.IsNullOrEmpty(groupHeader.DataField))
                {
                    object g = Value(row, groupHeader.DataField);
                    if (first || !Equals(g, group))
                    {
                        if (!first) put(Render(groupFooter, row));
                        put(Render(groupHeader, row));
                        group = g;
                    }
                }
                first = false;
                put(new List<Row> { Line(Detail, row) });
            }
            if (!first && groupFooter != null) put(Render(groupFooter, null));
            put(Render(reportFooter));
            if (lines.Count > 0 || Document.Pages.Count == 0) flush();
            ReportEnd?.Invoke(this, EventArgs.Empty);
        }

        // One record per FetchData: bound rows of the DataSource, or (unbound) until the handler sets EOF; no rows without either.
        private IEnumerable<object> Rows()
        {
            IEnumerable source = null;
            if (DataSource is DataTable) source = ((DataTable)DataSource).Rows;
            else if (DataSource is DataView) source = (DataView)DataSource;
            if (source != null)
            {
                foreach (object r in source) { Fetch(); yield return r; }
            }
            else if (DataSource is IDataReader)
            {
                var reader = (IDataReader)DataSource;
                while (reader.Read()) { Fetch(); yield return reader; }
            }
            else if (FetchData != null)
            {
                while (!Fetch()) yield return null;
            }
        }

        private bool Fetch()
        {
            var e = new FetchEventArgs();
            FetchData?.Invoke(this, e);
            return e.EOF;
        }

        private object Value(object row, string field)
        {
            if (row is DataRow && ((DataRow)row).Table.Columns.Contains(field)) return ((DataRow)row)[field];
            if (row is DataRowView && ((DataRowView)row).Row.Table.Columns.Contains(field)) return ((DataRowView)row)[field];
            if (row is IDataRecord)
            {
                var rec = (IDataRecord)row;
                for (int i = 0; i < rec.FieldCount; i++) if (string.Equals(rec.GetName(i), field, StringComparison.OrdinalIgnoreCase)) return rec.GetValue(i);
            }
            object v; return Fields.TryGetValue(field, out v) ? v : null;
        }

        private string Text(ARControl c, object row)
        {
            if (c is Line) return new string('-', Math.Max(1, (int)Math.Round(Math.Abs(((Line)c).X2 - ((Line)c).X1) * 10)));
            if (string.IsNullOrEmpty(c.DataField)) return c.Text ?? "";
            object v = Value(row, c.DataField);
            string fmt = c is TextBox ? ((TextBox)c).OutputFormat : null;
            if (v == null || v is DBNull) return "";
            if (!string.IsNullOrEmpty(fmt) && v is IFormattable) return ((IFormattable)v).ToString(fmt, null);
            return Convert.ToString(v);
        }

        private class Row { public string Text; public string[] Cells; }

        // A row of controls put in columns by Location.X (1 inch = 10 characters); the cells are the controls' texts.
        private Row Line(Section s, object row, IEnumerable<ARControl> controls = null)
        {
            var sb = new StringBuilder();
            var cells = new List<string>();
            foreach (var c in (controls ?? s.Controls.Cast<ARControl>()).Where(c => c.Visible).OrderBy(c => c.Left))
            {
                int col = (int)Math.Round(c.Left * 10);
                if (sb.Length < col) sb.Append(' ', col - sb.Length);
                else if (sb.Length > 0 && sb[sb.Length - 1] != ' ') sb.Append(' ');
                cells.Add(Text(c, row));
                sb.Append(cells[cells.Count - 1]);
            }
            string line = sb.ToString().TrimEnd();
            int width = (int)Math.Round(PrintWidth * 10);
            return new Row { Text = width > 0 && line.Length > width ? line.Substring(0, width) : line, Cells = cells.ToArray() };
        }

        // A section other than Detail: one line per distinct Top of its controls.
        private List<Row> Render(Section s, object row = null)
        {
            var result = new List<Row>();
            if (s == null || !s.Visible) return result;
            foreach (var g in s.Controls.Cast<ARControl>().Where(c => c.Visible).GroupBy(c => Math.Round(c.Top, 2)).OrderBy(g => g.Key))
                result.Add(Line(s, row, g));
            return result;
        }
    }

    /// <summary>Name→value pairs a FetchData handler fills in unbound mode; read by DataField.</summary>
    public class FieldCollection : Dictionary<string, object>
    {
        /// <summary>
        /// Values are stored directly under case-insensitive names. In ActiveReports the collection
        /// holds Field objects that are added by name, and a handler sets each one's Value
        /// property.
        /// </summary>
        public FieldCollection() : base(StringComparer.OrdinalIgnoreCase) { }
    }

    public class SectionCollection : CollectionBase
    {
        public void Add(Section section) { List.Add(section); }
        public Section this[int index] { get { return (Section)List[index]; } }
        public Section this[string name] { get { return List.Cast<Section>().FirstOrDefault(s => s.Name == name); } }
    }
}
