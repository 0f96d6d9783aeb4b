using System;
using DataDynamics.ActiveReports;
using DataDynamics.ActiveReports.Document;

namespace [!output SAFE_NAMESPACE_NAME]
{
	/// <summary>
	/// Summary description for [!output SAFE_CLASS_NAME].
	/// </summary>
	public class [!output SAFE_CLASS_NAME] : ActiveReport3
	{
		public [!output SAFE_CLASS_NAME]()
		{
			InitializeReport();
		}

		#region ActiveReports Designer generated code
		private void InitializeReport()
		{
		}
		#endregion
	}
}
