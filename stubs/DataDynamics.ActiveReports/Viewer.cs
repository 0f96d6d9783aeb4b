// Stand-in for the report engine's viewer control (DataDynamics.ActiveReports.Viewer.Viewer), which no registry serves:
// shows the current page's text lines in a monospaced font scaled by Zoom.
using System;
using System.Drawing;
using System.Windows.Forms;
using ARDocument = DataDynamics.ActiveReports.Document.Document;

namespace DataDynamics.ActiveReports.Viewer
{
    public enum ViewType { Normal, MultiplePage, Continuous }

    public class ReportViewerSettings
    {
        private readonly Viewer owner;
        private int currentPage; private float zoom = 1f; private ViewType viewType;
        internal ReportViewerSettings(Viewer owner) { this.owner = owner; MultiplePageCols = 1; MultiplePageRows = 1; }
        public int CurrentPage { get { return currentPage; } set { currentPage = value; owner.RefreshView(); } }
        public int MultiplePageCols { get; set; }
        public int MultiplePageRows { get; set; }
        /// <summary>
        /// Setting ViewType only repaints. PaintPage always draws the one current page, so
        /// MultiplePage and Continuous look like Normal here, while ActiveReports lays out several
        /// pages or a scrolling run of pages.
        /// </summary>
        public ViewType ViewType { get { return viewType; } set { viewType = value; owner.RefreshView(); } }
        public float Zoom { get { return zoom; } set { zoom = value; owner.RefreshView(); } }
    }

    public class TableOfContentsPane
    {
        /// <summary>
        /// Text and Width are only stored. The viewer adds no table of contents pane, so setting
        /// them changes nothing on screen.
        /// </summary>
        public string Text { get; set; }
        public int Width { get; set; }
    }

    public class ToolbarSettings
    {
        private readonly Viewer owner; private bool visible = true;
        internal ToolbarSettings(Viewer owner) { this.owner = owner; }
        public Font Font { get { return owner.bar.Font; } set { owner.bar.Font = value; } }
        public bool Visible { get { return visible; } set { visible = value; owner.bar.Visible = value; } }
    }

    public class Viewer : UserControl
    {
        private ARDocument document;
        internal readonly System.Windows.Forms.Label bar = new System.Windows.Forms.Label { Dock = DockStyle.Top, Height = 20 };
        private readonly Panel page = new DoubleBufferedPanel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = Color.White };

        public Viewer()
        {
            ReportViewer = new ReportViewerSettings(this);
            TableOfContents = new TableOfContentsPane();
            Toolbar = new ToolbarSettings(this);
            page.Paint += PaintPage;
            Controls.Add(page);
            Controls.Add(bar);
        }

        public ReportViewerSettings ReportViewer { get; private set; }
        public TableOfContentsPane TableOfContents { get; private set; }
        public ToolbarSettings Toolbar { get; private set; }
        public int TabTitleLength { get; set; }

        public ARDocument Document
        {
            get { return document; }
            set
            {
                if (document != null) document.Pages.Changed -= PagesChanged;
                document = value;
                if (document != null) document.Pages.Changed += PagesChanged;
                PagesChanged(null, EventArgs.Empty);
            }
        }

        private void PagesChanged(object sender, EventArgs e)
        {
            int count = document == null ? 0 : document.Pages.Count;
            if (ReportViewer.CurrentPage > count || (ReportViewer.CurrentPage == 0 && count > 0)) ReportViewer.CurrentPage = Math.Min(count, 1);
            else RefreshView();
        }

        internal void RefreshView()
        {
            if (InvokeRequired) { BeginInvoke((Action)RefreshView); return; }
            int count = document == null ? 0 : document.Pages.Count;
            bar.Text = string.Format(" {0} / {1}   {2:0}%", ReportViewer.CurrentPage, count, ReportViewer.Zoom * 100);
            page.Invalidate();
        }

        private void PaintPage(object sender, PaintEventArgs e)
        {
            int n = ReportViewer.CurrentPage;
            if (document == null || n < 1 || n > document.Pages.Count) return;
            using (var font = new Font(FontFamily.GenericMonospace, Math.Max(1f, 10f * ReportViewer.Zoom)))
            {
                float y = 4, h = font.GetHeight(e.Graphics);
                foreach (var line in document.Pages[n - 1].Lines)
                {
                    e.Graphics.DrawString(line, font, Brushes.Black, 4 + page.AutoScrollPosition.X, y + page.AutoScrollPosition.Y);
                    y += h;
                }
                page.AutoScrollMinSize = new Size(0, (int)y + 4);
            }
        }

        private class DoubleBufferedPanel : Panel { public DoubleBufferedPanel() { DoubleBuffered = true; ResizeRedraw = true; } }
    }
}
