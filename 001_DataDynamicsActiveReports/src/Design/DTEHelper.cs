/*
 * Reads project and project-item properties by name through the Visual Studio automation model,
 * turning a null owner, a failed lookup or a non-string value into an empty string. GetProjectItem
 * likewise turns a failed lookup into null instead of an exception.
 */
namespace DataDynamics.ActiveReports.Design
{
	internal class DTEHelper
	{
		public static string GetFileName(EnvDTE.ProjectItem projectItem)
		{
			return GetPropertyValue(projectItem, "FileName");
		}

		public static string GetFullPath(EnvDTE.Project project)
		{
			return GetPropertyValue(project, "FullPath");
		}

		public static string GetFullPath(EnvDTE.ProjectItem projectItem)
		{
			return GetPropertyValue(projectItem, "FullPath");
		}

		static public EnvDTE.ProjectItem GetProjectItem(EnvDTE.ProjectItems items, string name)
		{
			try
			{
				return items.Item(name);
			}
			catch
			{ }
			return null;
		}

		static public string GetPropertyValue(EnvDTE.Project project, string name)
		{
			if (project == null)
				return string.Empty;
			return GetPropertyValue(project.Properties, name);
		}

		static public string GetPropertyValue(EnvDTE.ProjectItem projectItem, string name)
		{
			if (projectItem == null)
				return string.Empty;
			return GetPropertyValue(projectItem.Properties, name);
		}

		static private string GetPropertyValue(EnvDTE.Properties properties, string name)
		{
			try
			{
				// A null Value gets through the cast and comes back as null, not as an empty
				// string.
				return (string)properties.Item(name).Value;
			}
			catch
			{ }
			return string.Empty;
		}
	}
}
