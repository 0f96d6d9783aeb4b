/*
 * Creates one resource manager for the package's string table on first use and looks strings up
 * through it. When a name is missing or maps to an empty string, the caller's default is returned
 * instead.
 */
using System.Reflection;
using System.Resources;

namespace DataDynamics.ActiveReports.Package
{
	/// <summary>
	/// Provides global access to the string resources.
	/// </summary>
	class Globals
	{
		private static System.Resources.ResourceManager stringResourceManager;

		internal static System.Resources.ResourceManager StringResourceManager
		{
			get
			{
				if (stringResourceManager == null)
					stringResourceManager = new System.Resources.ResourceManager(
						"DataDynamics.ActiveReports.Package.Resources.Strings", Assembly.GetExecutingAssembly());
				return stringResourceManager;
			}
		}

		internal static string GetString(string resourceName, string defaultValue)
		{
			// Lookups are serialized by locking on the shared manager.
			lock (StringResourceManager)
			{
				string s = StringResourceManager.GetString(resourceName);
				if (s == null || s.Length == 0) s = defaultValue;
				return s;
			}
		}
	}
}
