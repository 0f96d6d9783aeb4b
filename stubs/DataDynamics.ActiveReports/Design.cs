// Stand-in for the report engine's designer side (DataDynamics.ActiveReports.Design: ReportDesigner, ReportExplorer,
// IOleCommandTarget, tagOLECMD, IPackageService), which no registry serves. Written from the calls the hosted
// package makes: the package routes designer commands to the active ReportDesigner and shows the report's
// structure in the ReportExplorer control.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DataDynamics.ActiveReports.Design
{
    /// <summary>A command's flags and id, filled in by the designer during QueryStatus.</summary>
    public class tagOLECMD
    {
        public int cmdID;
        public int cmdf;
    }

    /// <summary>The designer's command target, called by the hosting package.</summary>
    public interface IOleCommandTarget
    {
        int QueryStatus(ref Guid pguidCmdGroup, int cCmds, tagOLECMD prgCmds, IntPtr pCmdText);
        int Exec(ref Guid pguidCmdGroup, int nCmdID, int nCmdexecopt, object[] pvaIn, IntPtr pvaOut);
    }

    /// <summary>What the hosting package offers the designer: hosts, references, builds, the output window.</summary>
    public interface IPackageService
    {
        void AddHost(IDesignerHost host);
        void RemoveHost(IDesignerHost host);
        void UpdateCommandUI(bool immediateUpdate);
        void AddReference(IDesignerHost host, Type type);
        void AddReference(IDesignerHost host, string name, string assemblyName);
        void AddWebReference(IDesignerHost host, string name, string assemblyName);
        void BuildProject();
        bool IsWebProject(IDesignerHost host);
        string Version { get; }
        void OutputWindow(ArrayList errors);
        void ExecuteCommand(string command);
        void RefreshExplorer();
    }

    /// <summary>
    /// The designer's command table: the package's command group and the ids the designer handles. It is the
    /// designer's copy of the command table the package is built with (the two sides share one table).
    /// </summary>
    public static class DesignerCommands
    {
        public static readonly Guid Group = new Guid("{803fbc88-27d9-4621-b1f8-fb3789459691}");
        public const int Variables = 0x701, Parameters = 0x702, Fields = 0x703, Fonts = 0x704, Colors = 0x705,
            Images = 0x706, Styles = 0x707, Controls = 0x708, Reports = 0x709,
            SizeToGrid = 0x70A, SizeToHeight = 0x33, SizeToWidth = 0x32;
    }

    /// <summary>
    /// The root designer of an ActiveReport3. Its view lists one category of the report's contents (fields, fonts,
    /// controls …) chosen by the list commands; the size commands work on the selected controls (all controls
    /// when the host has no selection service).
    /// </summary>
    public class ReportDesigner : ComponentDesigner, IRootDesigner, IOleCommandTarget
    {
        private const int OLECMDF_SUPPORTED = 1, OLECMDF_ENABLED = 2, OLECMDF_LATCHED = 4;
        private const int OLECMDERR_E_NOTSUPPORTED = unchecked((int)0x80040100);
        private readonly ListBox view = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };
        public const float GridSize = 0.0625f;

        public ActiveReport3 Report { get { return Component as ActiveReport3; } }
        public int CurrentList { get; private set; }
        public IList Items { get { return view.Items; } }

        public override void Initialize(IComponent component)
        {
            base.Initialize(component);
            ShowList(DesignerCommands.Reports);
        }

        #region IRootDesigner
        ViewTechnology[] IRootDesigner.SupportedTechnologies { get { return new[] { ViewTechnology.WindowsForms }; } }
        object IRootDesigner.GetView(ViewTechnology technology) { return view; }
        #endregion

        private IEnumerable<ARControl> AllControls()
        {
            return Report == null ? Enumerable.Empty<ARControl>() : Report.Sections.Cast<Section>().SelectMany(s => s.Controls.Cast<ARControl>());
        }

        private List<ARControl> Selected()
        {
            var selection = GetService(typeof(ISelectionService)) as ISelectionService;
            return selection == null ? AllControls().ToList() : selection.GetSelectedComponents().OfType<ARControl>().ToList();
        }

        private IEnumerable<string> ListOf(int command)
        {
            var controls = AllControls();
            switch (command)
            {
                case DesignerCommands.Variables: return Report.Fields.Keys;
                case DesignerCommands.Parameters: return controls.Select(c => c.DataField).Where(f => f != null && f.StartsWith("param:")).Distinct();
                case DesignerCommands.Fields: return controls.Select(c => c.DataField).Where(f => !string.IsNullOrEmpty(f)).Distinct();
                case DesignerCommands.Fonts: return controls.Where(c => c.Font != null).Select(c => c.Font.Name + " " + c.Font.SizeInPoints + "pt").Distinct();
                case DesignerCommands.Colors: return controls.Select(c => c.Style).Where(s => s != null && s.Contains("color")).Distinct();
                case DesignerCommands.Images: return controls.OfType<Picture>().Select(c => c.Name);
                case DesignerCommands.Styles: return controls.Select(c => c.Style).Where(s => !string.IsNullOrEmpty(s)).Distinct();
                case DesignerCommands.Controls: return controls.Select(c => c.Name + " (" + c.GetType().Name + ")");
                default: return Report.Sections.Cast<Section>().Select(s => s.Name + " (" + s.GetType().Name + ")");
            }
        }

        private void ShowList(int command)
        {
            CurrentList = command;
            view.Items.Clear();
            if (Report != null) foreach (var item in ListOf(command)) view.Items.Add(item);
        }

        private static float Snap(float v) { return (float)Math.Round(v / GridSize) * GridSize; }

        #region IOleCommandTarget
        /// <summary>
        /// Answers only the single command in prgCmds and ignores cCmds and pCmdText. The OLE
        /// QueryStatus contract fills the flags of each of the cCmds commands in an array and may
        /// return command text.
        /// </summary>
        public int QueryStatus(ref Guid pguidCmdGroup, int cCmds, tagOLECMD prgCmds, IntPtr pCmdText)
        {
            if (pguidCmdGroup != DesignerCommands.Group) return OLECMDERR_E_NOTSUPPORTED;
            int id = prgCmds.cmdID;
            bool enabled;
            if (id >= DesignerCommands.Variables && id <= DesignerCommands.Reports) enabled = Report != null;
            else if (id == DesignerCommands.SizeToGrid) enabled = Selected().Count > 0;
            else if (id == DesignerCommands.SizeToHeight || id == DesignerCommands.SizeToWidth) enabled = Selected().Count > 1;
            else return OLECMDERR_E_NOTSUPPORTED;
            prgCmds.cmdf = OLECMDF_SUPPORTED | (enabled ? OLECMDF_ENABLED : 0) | (id == CurrentList ? OLECMDF_LATCHED : 0);
            return 0;
        }

        /// <summary>
        /// nCmdexecopt, pvaIn and pvaOut are ignored, so no command takes input or returns output.
        /// The OLE Exec contract passes arguments in pvaIn and results back through pvaOut.
        /// </summary>
        public int Exec(ref Guid pguidCmdGroup, int nCmdID, int nCmdexecopt, object[] pvaIn, IntPtr pvaOut)
        {
            if (pguidCmdGroup != DesignerCommands.Group) return OLECMDERR_E_NOTSUPPORTED;
            var selected = Selected();
            if (nCmdID >= DesignerCommands.Variables && nCmdID <= DesignerCommands.Reports) ShowList(nCmdID);
            else if (nCmdID == DesignerCommands.SizeToGrid)
                foreach (var c in selected) { c.Location = new PointF(Snap(c.Left), Snap(c.Top)); c.Size = new SizeF(Snap(c.Width), Snap(c.Height)); }
            else if (nCmdID == DesignerCommands.SizeToHeight && selected.Count > 0) foreach (var c in selected) c.Height = selected[0].Height;
            else if (nCmdID == DesignerCommands.SizeToWidth && selected.Count > 0) foreach (var c in selected) c.Width = selected[0].Width;
            else return OLECMDERR_E_NOTSUPPORTED;
            var changes = GetService(typeof(IComponentChangeService)) as IComponentChangeService;
            if (changes != null) changes.OnComponentChanged(Component, null, null, null);
            return 0;
        }
        #endregion
    }

    /// <summary>A tree of the report: its sections, each with its controls and their data fields.</summary>
    public class ReportExplorer : UserControl
    {
        private ActiveReport3 report;
        private readonly TreeView tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };

        public ReportExplorer() { Controls.Add(tree); }

        public TreeView Tree { get { return tree; } }

        public ActiveReport3 Report
        {
            get { return report; }
            set { report = value; Fill(); }
        }

        private void Fill()
        {
            tree.BeginUpdate();
            tree.Nodes.Clear();
            if (report != null)
            {
                var root = tree.Nodes.Add(report.Site != null ? report.Site.Name : report.GetType().Name);
                foreach (Section s in report.Sections)
                {
                    var node = root.Nodes.Add(s.Name + " (" + s.GetType().Name + ")");
                    foreach (ARControl c in s.Controls)
                        node.Nodes.Add(c.Name + (string.IsNullOrEmpty(c.DataField) ? "" : " [" + c.DataField + "]"));
                }
                var fields = root.Nodes.Add("Fields");
                foreach (var c in report.Sections.Cast<Section>().SelectMany(s => s.Controls.Cast<ARControl>()).Where(c => !string.IsNullOrEmpty(c.DataField)).Select(c => c.DataField).Distinct())
                    fields.Nodes.Add(c);
                root.ExpandAll();
            }
            tree.EndUpdate();
        }
    }
}
