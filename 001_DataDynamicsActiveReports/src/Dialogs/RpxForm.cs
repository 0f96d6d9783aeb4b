/*
 * The caller sets Project and Reports before showing the dialog: their setters fill the label and
 * list, reset the progress bar and pick the web.config default. btnConvert_Click disables itself,
 * sizes the progress bar to the report count, hands the bar to the converter for the rewrite, runs
 * the reference and web.config steps that are checked, and closes the dialog with OK.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using DataDynamics.ActiveReports.Converter;
using DataDynamics.ActiveReports.Design;
using DataDynamics.ActiveReports.Package.Dialogs;

namespace DataDynamics.ActiveReports.Dialogs
{
	/// <summary>
	/// The converter's dialog for one project: lists the project's reports and, on Convert, rewrites them
	/// (ModifyRpx, advancing the progress bar per report), swaps the project's engine references and updates
	/// web.config as the check boxes say.
	/// </summary>
	public class RpxForm : Form
	{
		private readonly ARReportConverter converter;
		/// <summary>
		/// Each item is a Report; the list box shows its RpxFileName.
		/// </summary>
		private ArrayList reports;
		private EnvDTE.Project project;
		private System.Windows.Forms.Label lblProject;
		private ListBox lstReports;
		private CheckBox chkReferences;
		private CheckBox chkWebConfig;
		private ProgressBar progressBar;
		private Button btnConvert;
		private Button btnClose;

		public RpxForm(ARReportConverter converter)
		{
			this.converter = converter;
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.lblProject = new System.Windows.Forms.Label();
			this.lstReports = new ListBox();
			this.chkReferences = new CheckBox();
			this.chkWebConfig = new CheckBox();
			this.progressBar = new ProgressBar();
			this.btnConvert = new Button();
			this.btnClose = new Button();
			this.SuspendLayout();
			this.lblProject.Location = new Point(12, 9);
			this.lblProject.Size = new Size(416, 20);
			this.lstReports.Location = new Point(12, 32);
			this.lstReports.Size = new Size(416, 140);
			this.lstReports.HorizontalScrollbar = true;
			this.chkReferences.Location = new Point(12, 180);
			this.chkReferences.Size = new Size(416, 20);
			this.chkReferences.Text = DialogStrings.Get("RPXFORMREFERENCES", "Update the project's report engine references");
			this.chkReferences.Checked = true;
			this.chkWebConfig.Location = new Point(12, 202);
			this.chkWebConfig.Size = new Size(416, 20);
			this.chkWebConfig.Text = DialogStrings.Get("RPXFORMWEBCONFIG", "Update web.config");
			this.progressBar.Location = new Point(12, 230);
			this.progressBar.Size = new Size(416, 18);
			this.progressBar.Step = 1;
			this.btnConvert.Location = new Point(272, 258);
			this.btnConvert.Size = new Size(75, 24);
			this.btnConvert.Text = DialogStrings.Get("RPXFORMCONVERT", "Convert");
			this.btnConvert.Click += new EventHandler(this.btnConvert_Click);
			this.btnClose.Location = new Point(353, 258);
			this.btnClose.Size = new Size(75, 24);
			this.btnClose.Text = DialogStrings.Get("RPXFORMCLOSE", "Close");
			this.btnClose.DialogResult = DialogResult.Cancel;
			this.AcceptButton = this.btnConvert;
			this.CancelButton = this.btnClose;
			this.ClientSize = new Size(440, 292);
			this.Controls.AddRange(new Control[] { this.lblProject, this.lstReports, this.chkReferences, this.chkWebConfig, this.progressBar, this.btnConvert, this.btnClose });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = DialogStrings.Get("ARCONVERTER", "ActiveReports Report Converter");
			this.ResumeLayout(false);
		}
		#endregion

		public ArrayList Reports
		{
			get { return reports; }
			set
			{
				reports = value;
				lstReports.Items.Clear();
				if (reports != null)
					foreach (Report report in reports)
						lstReports.Items.Add(report.RpxFileName);
				// A new list resets progress and enables Convert again after an earlier run.
				progressBar.Value = 0;
				btnConvert.Enabled = true;
			}
		}

		public EnvDTE.Project Project
		{
			get { return project; }
			set
			{
				project = value;
				if (project == null)
					return;
				lblProject.Text = project.Name;
				// web.config is offered for web projects and for projects that already have one.
				chkWebConfig.Checked = project.Kind.ToUpper() == DTEConstants.vsProjectKindWeb
					|| DTEHelper.GetProjectItem(project.ProjectItems, "web.config") != null;
			}
		}

		private void btnConvert_Click(object sender, EventArgs e)
		{
			btnConvert.Enabled = false;
			// Math.Max keeps the maximum at least 1 when there are no reports, such as 0 reports
			// giving a maximum of 1.
			progressBar.Maximum = Math.Max(1, reports == null ? 0 : reports.Count);
			progressBar.Value = 0;
			converter.ModifyRpx(progressBar);
			if (chkReferences.Checked)
				converter.ChangeReferences(project.Object as VSLangProj.VSProject);
			if (chkWebConfig.Checked)
				converter.ModifyWebConfig(project);
			// Setting DialogResult closes a modally shown dialog.
			this.DialogResult = DialogResult.OK;
		}
	}
}

namespace DataDynamics.ActiveReports.Package.Dialogs
{
	/// <summary>The dialogs' texts, from the package's string resources.</summary>
	internal static class DialogStrings
	{
		internal static string Get(string name, string defaultValue)
		{
			return Globals.GetString(name, defaultValue);
		}
	}
}
