/*
 * Searches the Visual Studio code model of project items for classes whose full name equals a
 * given type name, and tells whether a project is a web project. FindCodeElements stores the name
 * in a static field and then collects matches into a list. The item-collection overload walks
 * every item and its nested items, while the single-item overload scans only that file. Within a
 * file, the walk descends namespaces through Members and other elements through Children.
 * Exceptions while reading a code model or an element's children are swallowed, so that part is
 * skipped.
 */
using System;
using System.Collections;

using EnvDTE;
using VSLangProj;

namespace DataDynamics.ActiveReports.Design
{
	internal class ProjectHelper
	{
		/// <summary>
		/// Compared with the containing project's Kind after upper-casing it, so this constant must
		/// stay in upper case.
		/// </summary>
		private const string projectKindWeb = "{E24C65DC-7377-472B-9ABA-BC803B73C61A}";
		private static string filterTypeName = "";

		public static CodeType[] FindCodeElements(ProjectItem projectItem, string filterTypeName)
		{
			// MatchCodeElement reads this static field, so it must be set before the walk begins.
			ProjectHelper.filterTypeName = filterTypeName;
			ArrayList elements = new ArrayList();
			PickCodeElements(projectItem, elements);
			return (CodeType[])elements.ToArray(typeof(CodeType));
		}

		public static CodeType[] FindCodeElements(ProjectItems projectItems, string filterTypeName)
		{
			ProjectHelper.filterTypeName = filterTypeName;
			ArrayList elements = new ArrayList();
			PickCodeElements(projectItems, elements);
			CodeType[] result = new CodeType[elements.Count];
			// Every collected element passed MatchCodeElement as a CodeType, so each as-cast here
			// succeeds.
			for (int i = 0; i < elements.Count; i++)
				result[i] = elements[i] as CodeType;
			return result;
		}

		public static bool IsWebProject(IServiceProvider provider)
		{
			if (provider == null)
				return false;
			ProjectItem projectItem = provider.GetService(typeof(ProjectItem)) as ProjectItem;
			if (projectItem == null)
				return false;
			if (projectItem.ContainingProject.Kind.ToUpper().CompareTo(projectKindWeb) == 0)
				return true;
			return false;
		}

		static bool MatchCodeElement(CodeType codeType)
		{
			if (codeType == null)
				return false;

			if (codeType.Kind != vsCMElement.vsCMElementClass)
				return false;

			return codeType.FullName == filterTypeName;
		}

		static void PickCodeElements(ProjectItem projectItem, ArrayList elements)
		{
			try
			{
				if (projectItem != null && projectItem.FileCodeModel != null && projectItem.FileCodeModel.CodeElements != null)
					PickCodeTypeElements(projectItem.FileCodeModel.CodeElements, elements);
			}
			catch
			{ }
		}

		static void PickCodeElements(ProjectItems projectItems, ArrayList elements)
		{
			if (projectItems != null)
				for (int i = 1; i <= projectItems.Count; i++)
				{
					ProjectItem item = projectItems.Item(i);
					PickCodeElements(item, elements);
					// Nested items, such as files inside folders, are searched as well.
					PickCodeElements(item.ProjectItems, elements);
				}
		}

		static void PickCodeTypeElements(CodeElements codeElements, ArrayList itemList)
		{
			for (int i = 1; i <= codeElements.Count; i++)
			{
				CodeElement codeElement = codeElements.Item(i);
				if (MatchCodeElement(codeElement as CodeType))
					itemList.Add(codeElement);
				try
				{
					CodeNamespace codeSpace = (codeElement as CodeNamespace);
					// Namespaces expose their contents through Members and other elements through
					// Children, so classes nested in classes are reached too.
					CodeElements innerCodeElements = (codeSpace != null ? codeSpace.Members : codeElement.Children);
					if (innerCodeElements != null)
						PickCodeTypeElements(innerCodeElements, itemList);
				}
				catch
				{ }
			}
		}
	}
}
