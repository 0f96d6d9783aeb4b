/*
 * Hosts the design-time report explorer control as a Visual Studio tool-window pane. The
 * constructor builds the inner explorer docked to fill this control. The shell then calls SetSite
 * to hand over its service provider and CreatePaneWindow to reparent this control's window and
 * size it. The view-state and close calls only report success. The Report property passes the
 * edited component through to the inner explorer.
 */
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.VSIP;
using Microsoft.VisualStudio;

namespace DataDynamics.ActiveReports.Package
{
	[ToolboxItem(false)]
	[Guid("f50f867a-32fe-4bcb-8065-ff27fe5ffbb7")]
	public class ReportExplorer : UserControl, IVsWindowPane
	{
		private IVsWindowFrame windowFrame;
		private Microsoft.VisualStudio.OLE.Interop.IServiceProvider vsServiceProvider;
		
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private DataDynamics.ActiveReports.Design.ReportExplorer reportExplorer;

		public ReportExplorer()
		{
			// This call is required by the Windows Form Designer.
			InitializeComponent();

			Frame = null;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{	
      this.SuspendLayout();
      this.reportExplorer = new DataDynamics.ActiveReports.Design.ReportExplorer();
      // 
      // reportExplorer
      // 
      this.reportExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
      // 
      // MyToolWindow
      // 
      this.Size = new System.Drawing.Size(100, 100);
      this.Dock = System.Windows.Forms.DockStyle.Fill;
      this.BackColor = System.Drawing.SystemColors.ActiveCaptionText;
      // 
      // ReportExplorer
      // 
      this.Controls.Add(this.reportExplorer);
      this.Name = "MyToolWindow";
      this.ResumeLayout(false);

		}
    #endregion

		#region IVsWindowPane Members
		int IVsWindowPane.SetSite(Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider)
		{
			vsServiceProvider = serviceProvider;
			return VSConstants.S_OK;
		}

		int IVsWindowPane.TranslateAccelerator(MSG[] lpmsg)
		{
			// S_FALSE tells the shell the pane did not handle the message, so normal key
			// processing goes on.
			return VSConstants.S_FALSE;
		}

		int IVsWindowPane.SaveViewState(IStream pStream)
		{
			return VSConstants.S_OK;
		}

		int IVsWindowPane.LoadViewState(IStream pStream)
		{
			return VSConstants.S_OK;
		}

		int IVsWindowPane.GetDefaultSize(SIZE[] size)
		{
			// Only the first slot is filled, and an empty array still reports success with no size
			// set.
			if (size.Length >= 1)
			{
				size[0].cx = 150;
				size[0].cy = 150;
			}
			return VSConstants.S_OK;
		}

		int IVsWindowPane.CreatePaneWindow(System.IntPtr hwndParent, int x, int y, int cx, int cy, out System.IntPtr hwnd)
		{
			// Reading Handle creates the native window if it does not exist yet, which reparenting
			// needs.
			NativeMethods.SetParent(this.Handle, hwndParent);
			hwnd = this.Handle;
			// Size is the difference of the passed values: x=10 and cx=210 give a width of 200.
			this.Size = new Size(cx - x, cy - y);
			return VSConstants.S_OK;
		}

		int IVsWindowPane.ClosePane()
		{
			return VSConstants.S_OK;
		}

		#endregion

		#region Properties

		public IVsWindowFrame Frame
		{
			get {return windowFrame;}
			set {windowFrame = value;}
		}

    internal System.ComponentModel.IComponent Report
    {
      get { return reportExplorer == null ? null : reportExplorer.Report; }
      // A value that is not an ActiveReport3 is passed on as null.
      set { if (reportExplorer != null) reportExplorer.Report = value as ActiveReport3; }
    }

		#endregion
	}
}
