// Stand-in for the report engine's sections (DataDynamics.ActiveReports.Section and its kinds), which no registry serves.
using System.Collections;
using System.ComponentModel;
using System.Linq;

namespace DataDynamics.ActiveReports
{
    public abstract class Section : Component
    {
        protected Section() { Controls = new ControlCollection(); Visible = true; Height = 0.25f; }
        public string Name { get; set; }
        public float Height { get; set; }
        public ControlCollection Controls { get; private set; }
        public bool Visible { get; set; }
    }

    public class PageHeader : Section { }
    public class Detail : Section { }
    public class PageFooter : Section { }
    public class ReportHeader : Section { }
    public class ReportFooter : Section { }
    public class GroupHeader : Section { public string DataField { get; set; } }
    public class GroupFooter : Section { }

    public class ControlCollection : CollectionBase
    {
        public void Add(ARControl control) { List.Add(control); }
        public void AddRange(ARControl[] controls) { foreach (var c in controls) List.Add(c); }
        public ARControl this[int index] { get { return (ARControl)List[index]; } }
        public ARControl this[string name] { get { return List.Cast<ARControl>().FirstOrDefault(c => c.Name == name); } }
    }
}
