using System;
using DataDynamics.ActiveReports;
using DataDynamics.ActiveReports.Document;

namespace CsReports
{
	public class rptSales : ActiveReport
	{
		public System.Data.DataTable ds = null;

		public rptSales()
		{
			InitializeReport();
		}

		private void rptSales_FetchData(object sender, DataDynamics.ActiveReports.ActiveReport.FetchEventArgs eArgs)
		{
		}

		#region ActiveReports Designer generated code
		private DataDynamics.ActiveReports.ReportHeader ReportHeader = null;
		private DataDynamics.ActiveReports.Label lblTitle = null;
		private DataDynamics.ActiveReports.Picture picLogo = null;
		private DataDynamics.ActiveReports.PageHeader PageHeader = null;
		private DataDynamics.ActiveReports.Label lblCode = null;
		private DataDynamics.ActiveReports.Label lblName = null;
		private DataDynamics.ActiveReports.Label lblPrice = null;
		private DataDynamics.ActiveReports.Detail Detail = null;
		private DataDynamics.ActiveReports.TextBox txtCode = null;
		private DataDynamics.ActiveReports.TextBox txtName = null;
		private DataDynamics.ActiveReports.TextBox txtPrice = null;
		private DataDynamics.ActiveReports.PageFooter PageFooter = null;
		private DataDynamics.ActiveReports.Line lineFooter = null;
		public void InitializeReport()
		{
			this.LoadLayout(this.GetType(), "CsReports.rptSales.rpx");
			this.ReportHeader = ((DataDynamics.ActiveReports.ReportHeader)(this.Sections["ReportHeader"]));
			this.PageHeader = ((DataDynamics.ActiveReports.PageHeader)(this.Sections["PageHeader"]));
			this.Detail = ((DataDynamics.ActiveReports.Detail)(this.Sections["Detail"]));
			this.PageFooter = ((DataDynamics.ActiveReports.PageFooter)(this.Sections["PageFooter"]));
			this.FetchData += new DataDynamics.ActiveReports.ActiveReport.FetchEventHandler(this.rptSales_FetchData);
		}
		#endregion
	}
}
