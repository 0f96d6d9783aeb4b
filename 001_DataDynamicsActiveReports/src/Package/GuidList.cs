/*
 * Fixed GUIDs used across the package, referenced by name instead of being written out at each
 * use.
 */
using System;
namespace DataDynamics.ActiveReports.Package
{
	class GuidList
    {
        public static readonly Guid guidARVsPackagePkg = new Guid("{1cdd6cc9-502e-48d4-be65-9b6d42edc36d}");
        public static readonly Guid guidARVsPackageCmdSet = new Guid("{803fbc88-27d9-4621-b1f8-fb3789459691}");

		/// <summary>
		/// Same value as the Guid attribute on ReportExplorer, so the two must change together.
		/// Unlike its neighbours this field is not readonly.
		/// </summary>
		public static Guid guidToolWindowPersistance = new Guid("f50f867a-32fe-4bcb-8065-ff27fe5ffbb7");
		public readonly static Guid guidEditorFactory = new Guid("e5de7ec0-b25a-4946-bfc1-24795e406bcb");

		public readonly static Guid guidVSStd97 = new Guid("{5efc7975-14bc-11cf-9b2b-00aa00573819}");
		public readonly static Guid guidCSharp = new Guid("{FEB9DC82-97B9-11D0-B020-00C04FC2F7DD}");
		public readonly static Guid guidVB = new Guid("{164b10b9-b200-11d0-8c61-00a0c91e29d5}");
	};
}
