namespace DataDynamics.ActiveReports.Design
{
	/// <summary>
	/// Kind and language GUIDs of the development environment's automation model that the package compares
	/// project and item kinds with.
	/// </summary>
	internal static class DTEConstants
	{
		public const string vsProjectKindWeb = "{E24C65DC-7377-472B-9ABA-BC803B73C61A}";
		public const string vsProjectItemKindPhysicalFolder = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}";
		public const string vsProjectItemKindVirtualFolder = "{6BB5F8F0-4483-11D3-8BCF-00C04F8EC28C}";
		public const string vsCMLanguageCSharp = "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}";
		public const string vsCMLanguageVB = "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}";
	}
}
