// Stand-in for the report engine's report controls (DataDynamics.ActiveReports.TextBox, Label, Line …), which no registry serves.
using System.ComponentModel;
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    public abstract class ARControl : Component
    {
        protected ARControl() { Visible = true; }
        public string Name { get; set; }
        public PointF Location { get; set; }
        public SizeF Size { get; set; }
        public float Left { get { return Location.X; } set { Location = new PointF(value, Location.Y); } }
        public float Top { get { return Location.Y; } set { Location = new PointF(Location.X, value); } }
        public float Width { get { return Size.Width; } set { Size = new SizeF(value, Size.Height); } }
        public float Height { get { return Size.Height; } set { Size = new SizeF(Size.Width, value); } }
        public string DataField { get; set; }
        public virtual string Text { get; set; }
        public string Tag { get; set; }
        public bool Visible { get; set; }
        public Font Font { get; set; }
        public string Style { get; set; }
    }

    public class TextBox : ARControl { public string OutputFormat { get; set; } }
    public class Label : ARControl { }
    public class Line : ARControl
    {
        private float x1, y1;
        public float X1 { get { return x1; } set { x1 = value; Left = value; } }
        public float Y1 { get { return y1; } set { y1 = value; Top = value; } }
        public float X2 { get; set; }
        public float Y2 { get; set; }
    }
    public class Picture : ARControl { public Image Image { get; set; } }
    public class Shape : ARControl { }
}
