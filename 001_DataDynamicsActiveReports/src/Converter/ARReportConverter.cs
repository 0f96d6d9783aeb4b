/*
 * Finds report definition (.rpx) files in every project of the open IDE solution and converts
 * them, one project at a time. RunConverter passes each project through OpenProjects to
 * OpenProject, which fills the shared rpxFileList through a recursive walk in OpenProjectItems. It
 * then shows RpxForm for that project, and disposes and clears the reports once the dialog closes.
 * ModifyRpx, ChangeReferences and ModifyWebConfig rewrite the report files, the project's assembly
 * references and web.config. ModifyRpx only finds reports while that dialog is open. The static
 * Convert runs without the IDE on a caller-supplied list of Report objects.
 */
namespace DataDynamics.ActiveReports.Converter
{
	using System;
	using System.IO;
	using System.Xml;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
	using System.ComponentModel.Design;
	using System.Collections;
	using System.Collections.Specialized;
	using Microsoft.Win32;
	using DataDynamics.ActiveReports.Package;
	using EnvDTE;
	using Dlg = DataDynamics.ActiveReports.Dialogs;
	using DataDynamics.ActiveReports.Design;
	using Globals = DataDynamics.ActiveReports.Package.Globals;

	public class ARReportConverter : IDisposable
	{
		/// <summary>
		/// IDE automation root, whose solution is scanned for projects; cleared to null by Dispose.
		/// </summary>
		private EnvDTE.DTE dte;
		private IUIService uiService;
		/// <summary>
		/// Empty container created once here and handed to every Report.GetReport call.
		/// </summary>
		private ServiceContainer svc;
		/// <summary>
		/// Created lazily by the first project that has reports, then reused for later projects
		/// until Dispose.
		/// </summary>
		private Dlg.RpxForm rpxForm;
		/// <summary>
		/// Reports of the project being handled. It is filled by OpenProjectItems, read by
		/// ModifyRpx, and cleared again in OpenProject.
		/// </summary>
		private ArrayList rpxFileList;
		private string messageBoxCaption;
		/// <summary>
		/// Overwritten by the constructor with the IDE's own version string and passed to every
		/// Report.GetReport call.
		/// </summary>
		private string version = "7.1";
		/// <summary>
		/// Both arguments are required; a null in either throws before any field is set.
		/// </summary>
		internal ARReportConverter(DTE dte,IUIService uiService)
		{
			if (dte == null)
			{
				throw new ArgumentNullException("dte");
			}

			if (uiService == null)
			{
				throw new ArgumentNullException("uiService");
			}

			this.svc = new ServiceContainer();
			this.dte = dte;
			this.uiService = uiService;
			this.version = this.dte.Version;
			this.messageBoxCaption = Globals.GetString("ARCONVERTER", "ActiveReports Report Converter");
		}

		#region IDisposable Members

		public void Dispose()
		{
			// The form is disposed before the fields are dropped, because it was constructed with
			// a reference to this converter.
			if (this.rpxForm != null)
				this.rpxForm.Dispose();

			this.dte = null;
			this.svc = null;
			this.dte = null;
			this.uiService = null;
			this.version = null;
			this.messageBoxCaption = null;

			// Reports still in the list are cleared but not disposed here; OpenProject disposes
			// them after its dialog closes.
			if (this.rpxFileList != null)
			{
				this.rpxFileList.Clear();
				this.rpxFileList = null;
			}
		}

		#endregion
		#region Public Members

		internal void RunConverter()
		{
			// The previous cursor is restored in the finally block, so the wait cursor goes away
			// even if scanning throws.
			Cursor currentCursor = Cursor.Current;
			try
			{
				Cursor.Current = Cursors.WaitCursor;

				Projects projects = this.dte.Solution.Projects;
				// A solution without projects only gets a message; nothing is scanned.
				if ((projects == null) || (projects.Count < 1))
				{
					uiService.ShowMessage(Globals.GetString("CONVERTERNOSOLUTION","There are no projects in the solution."), this.messageBoxCaption);
					return;
				}

				this.OpenProjects(projects);
			}
			finally
			{
				Cursor.Current = currentCursor;
			}
		}

		#endregion
		#region Private Members
		/// <summary>
		/// Every project is visited in turn, and each one with items gets its own scan and dialog.
		/// The result is always true.
		/// </summary>
		private bool OpenProjects(Projects projects)
		{
			foreach (Project current in projects)
			{
				ProjectItems projectItems = current.ProjectItems;
				if (projectItems != null)
				{
					// Projects are reached through their item collection's ContainingProject, so a
					// project whose ProjectItems is null is skipped.
					Project containingProject = projectItems.ContainingProject;
					if (containingProject != null)
					{
						this.OpenProject(containingProject);
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Walks one item collection in depth and adds a Report to rpxFileList for each .rpx file.
		/// It expects OpenProject to have created the list first.
		/// </summary>
		private void OpenProjectItems(ProjectItems projectItems)
		{
			foreach (ProjectItem current in projectItems)
			{
				if (current.Properties != null)
				{
                  
					Properties properties = current.Properties;
					if (properties != null)
					{                
                        string fileName = current.FileNames[0];
                        // Items whose Kind equals either GUID have their children scanned
                        // recursively before the item's own file name is checked.
                        if (current.Kind == "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}" ||
                        current.Kind =="{6BB5F8F0-4483-11D3-8BCF-00C04F8EC28C}")
                        {
                            this.OpenProjectItems(current.ProjectItems);
                        }
                        // String.EndsWith is case-sensitive here, so only the lowercase extension
                        // is picked up.
                        if (fileName.EndsWith(".rpx"))
                        {
                            // ToUpper makes the GUID comparison case-insensitive against the
                            // uppercase literal.
                            if(current.ContainingProject != null && current.ContainingProject.Kind.ToUpper().CompareTo("{E24C65DC-7377-472B-9ABA-BC803B73C61A}") == 0 ) 
                            {
                                // Web site project --> find codebehind file
                                ProjectItem codeBehindItem =  null;
                                foreach(ProjectItem pi in projectItems)
                                {
                                    String name = pi.FileNames[0]; 

                                    // The code-behind is the first sibling whose file name extends
                                    // the report's. For example, Report1.rpx.cs matches
                                    // Report1.rpx, and the report's own entry is excluded.
                                    if( pi != null && pi != current && name != fileName && name.StartsWith(fileName) )
                                    {
                                        codeBehindItem = pi;
                                        break;
                                    }
                                }
                                // If no sibling matches, codeBehindItem stays null and is passed
                                // as null.
                                rpxFileList.Add(Report.GetReport(fileName, current, codeBehindItem, this.version, svc, this.uiService));
                            }
                            else
                            {                                
                                // Reports outside that project kind use the overload without a
                                // code-behind item.
                                rpxFileList.Add(Report.GetReport(fileName, current, this.version, svc, this.uiService));
                            }                          
                        }
					}
				}
			}

		}

		/// <summary>
		/// Collects the reports of one project and shows the dialog for them. Returns false, after
		/// a message, when the project has no .rpx files.
		/// </summary>
		private bool OpenProject(Project project)
		{
			if (this.rpxFileList == null)
			{
				this.rpxFileList = new ArrayList();
			}
			else
			{
				// Reusing and clearing the list keeps reports from an earlier project out of this
				// project's dialog.
				this.rpxFileList.Clear();
			}

			this.OpenProjectItems(project.ProjectItems);

			if (this.rpxFileList.Count == 0)
			{
				if (this.uiService != null)
				{
					this.uiService.ShowMessage(string.Format(Globals.GetString("CONVERTERNORPXFILES","There are no rpx files found in {0} project."),project.Name), this.messageBoxCaption);
				}
				return false;
			}

			if (this.rpxForm == null)
			{
				this.rpxForm = new DataDynamics.ActiveReports.Dialogs.RpxForm(this);
			}

			// The form gets the same list instance, so whatever runs while the dialog is open sees
			// the same reports as ModifyRpx.
			this.rpxForm.Reports = this.rpxFileList;
			this.rpxForm.Project = project;
			// Blocks until the dialog closes; the cleanup below runs only afterwards.
			this.uiService.ShowDialog(this.rpxForm);
            
			//Handle the cleanup of reports.
			foreach(Report r in this.rpxFileList) 
				r.Dispose();
			
			// After this, ModifyRpx finds no reports until OpenProject fills the list again.
			this.rpxFileList.Clear();
			this.rpxForm.Project = null; 
			return true;
		}

		/// <summary>
		/// Swaps known old report assembly references for files under the install path read from
		/// the registry. It returns silently if the key, the value, the project or its references
		/// are missing.
		/// </summary>
		internal void ChangeReferences(VSLangProj.VSProject project)
		{
			RegistryKey localKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Data Dynamics\ActiveReports for .Net 3.0", false);
			if (localKey == null)
			{
				return;
			}

			string installPath = localKey.GetValue("InstallPath") as string;
			if (installPath == null)
			{
				return;
			}

			if (project == null)
			{
				return;
			}
			
			VSLangProj.References references = project.References;
			if (references == null)
			{
				return;
			}

			// Matches are gathered first and removed after the loop, so the references collection
			// is not changed while it is being enumerated.
			ArrayList referencesToRemove = new ArrayList();
			StringCollection newReferences = new StringCollection();
			
			foreach (VSLangProj.Reference reference in references)
			{
				if (reference != null)
				{
					// Names must match exactly, including case. A reference named ActiveReports is
					// removed and replaced by InstallPath, a separator and ActiveReports3.dll.
					if (reference.Name.CompareTo("ActiveReports") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports3.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.Viewer") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.Viewer3.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.Chart") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.Chart.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.Interop") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.Interop.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.PdfExport") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.PdfExport.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.HtmlExport") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.HtmlExport.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.RtfExport") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.RtfExport.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.TextExport") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.TextExport.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.TiffExport") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.TiffExport.dll");
					}
					else if (reference.Name.CompareTo("ActiveReports.XlsExport") == 0)
					{
						referencesToRemove.Add(reference);
						newReferences.Add("ActiveReports.XlsExport.dll");
					}
				}
			}
			int count;
			VSLangProj.Reference reference1;
			count = referencesToRemove.Count;
			for (int i = 0; i < count; i++)
			{
				reference1 = referencesToRemove[i] as VSLangProj.Reference;
				if (reference1 != null)
				{
					reference1.Remove();
				}
			}

			// New references are added only after all old ones are removed, in the order they were
			// matched.
			foreach (string newReference in newReferences)
			{
				references.Add(installPath + Path.DirectorySeparatorChar + newReference);
			}
			referencesToRemove.Clear();
			newReferences.Clear();
		}

		/// <summary>
		/// Makes sure web.config lists the report assemblies, using the executing assembly's
		/// version. When no web.config is found, it creates one from the IDE's web item template
		/// for C# or VB, chosen by the project language. Other languages throw.
		/// </summary>
		internal void ModifyWebConfig(Project project)
		{
			ProjectItem webConfigItem = DTEHelper.GetProjectItem(project.ProjectItems, "web.config");
			if (webConfigItem == null)
			{
				RegistryKey localKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\VisualStudio\8.0");
				if (localKey != null)
				{
					string installDir = localKey.GetValue("InstallDir") as string;
					string templatePath = string.Empty;

					switch (project.CodeModel.Language)
					{
						case CodeModelLanguageConstants.vsCMLanguageCSharp:
							// The template path is built from the registry install directory and
							// the numeric LCID of the current UI culture.
							templatePath = installDir + @"ItemTemplatesCache\Web\CSharp\" + System.Globalization.CultureInfo.CurrentUICulture.LCID + @"\WebConfig.zip\WebConfig.vstemplate";
							break;
						case CodeModelLanguageConstants.vsCMLanguageVB:
							templatePath = installDir + @"ItemTemplatesCache\Web\VisualBasic\" + System.Globalization.CultureInfo.CurrentUICulture.LCID + @"\WebConfig.zip\WebConfig.vstemplate";
							break;
						default:
							throw new ApplicationException("Language currently not supported.");
					}
					webConfigItem = project.ProjectItems.AddFromTemplate(templatePath, "web.config");
				}
			}

			string webConfigFileName = string.Empty;
			string assemblyVersion = string.Empty;

			if (webConfigItem != null)
			{
				webConfigFileName = webConfigItem.FileNames[0];
				assemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
			}
			
			// Both strings are set together, so this throws only when no web.config item was found
			// or created.
			if (webConfigFileName == string.Empty && assemblyVersion == string.Empty)
			{
				throw new System.ApplicationException("Couldn't find or create the web.config file.");
			}

			bool update = false;
			XmlDocument webConfig = new XmlDocument();
			// With no resolver, Load does not fetch external resources such as DTDs that the file
			// refers to.
			webConfig.XmlResolver = null;
			webConfig.Load(webConfigFileName);

			XmlNamespaceManager nsManager = null;
			bool nsSupplied = false;

			// When the root element has a namespace, the XPath queries need the bs prefix bound to
			// it. Created elements also get that namespace so they match their siblings.
			string ns = webConfig.DocumentElement.NamespaceURI;
			if (ns != string.Empty)
			{
				nsSupplied = true;
				nsManager = new XmlNamespaceManager(webConfig.NameTable);
				nsManager.AddNamespace("bs", ns);
			}
			// dllnamesV3, dllnamesV2 and present are parallel arrays of eleven entries each. Index
			// i in one array refers to the same assembly in the others, so they must grow or
			// shrink together.
			string[] dllnamesV3 = { 
				"ActiveReports3", 
				"ActiveReports.Viewer3",
				"ActiveReports.Design3",
				"ActiveReports.HtmlExport",
				"ActiveReports.PdfExport",
				"ActiveReports.RtfExport",
				"ActiveReports.TiffExport",
				"ActiveReports.TextExport",
				"ActiveReports.XlsExport",
				"ActiveReports.Chart",
				"ActiveReports.Web"};

			// Only the first three positions have older names; the rest are null.
			string[] dllnamesV2 = {
				"ActiveReports",
				"ActiveReports.Viewer",
				"ActiveReports.Design2",
				null, null, null, null, null, null, null, null };

			XmlNode refNode = null;
			
			if (nsSupplied)
			{
				refNode = webConfig.SelectSingleNode("//bs:system.web/bs:compilation/bs:assemblies", nsManager);
			}
			else
			{
				refNode = webConfig.SelectSingleNode("//system.web/compilation/assemblies");
			}

			if (refNode != null)
			{
				int i;
				int length = dllnamesV3.Length;
				// Marks which dllnamesV3 positions already have an entry, so missing ones can be
				// added afterwards.
				bool[] present = {false, false, false, false, false, false, false, false, false, false,false};
				XmlNodeList assemblies = refNode.ChildNodes;

				foreach (XmlNode assembly in assemblies)
				{
					if (!(assembly is XmlComment))
					{
						// Entries without an assembly attribute are left as they are.
						XmlNode assemblyAttrib = assembly.Attributes.GetNamedItem("assembly","");
						if (assemblyAttrib != null)
						{
							for (i = 0;i < length; i++) 
							{
                                // Project has ActiveReports 2.0 references
                                // Update them to Version 3.0 ReportReferences 
                                if (assemblyAttrib.Value.StartsWith(String.Format("{0},",dllnamesV3[i])) || assemblyAttrib.Value.StartsWith(String.Format("{0},",dllnamesV2[i])))
                                {
                                    present[i] = true;
                                    // The trailing comma in the prefix test keeps ActiveReports
                                    // from matching ActiveReports.Viewer. An entry starting with
                                    // ActiveReports.Viewer, becomes ActiveReports.Viewer3,Version=
                                    // followed by the executing assembly's version.
                                    string value = String.Format("{0},Version={1},Culture=neutral,PublicKeyToken=CC4967777C49A3FF",dllnamesV3[i],assemblyVersion); 
                                    
                                    if (assemblyAttrib.Value != value )
                                    { 
                                        assemblyAttrib.Value = value;
                                        update = true;
                                        // The inner loop stops after the first rewrite; unchanged
                                        // matches keep it running.
                                        break;
                                    }                                
                                }
							}
						}
					}
				}
                // Of the missing entries, only indexes 0 and 1 are appended, the core assembly and
                // the viewer.
                length = 2; // Only the first two references need to be added
				for (i = 0; i < length; i++) 
				{
					if (!present[i])
					{
						update = true;
						XmlElement add = webConfig.CreateElement(string.Empty, "add", ns);
						refNode.AppendChild(add);
                       
                        //Updating the version of the added references as well to 3.0
                        XmlAttribute attribute = webConfig.CreateAttribute(string.Empty, "assembly", string.Empty);
                        attribute.Value = String.Format("{0},Version={1},Culture=neutral,PublicKeyToken=CC4967777C49A3FF", dllnamesV3[i], assemblyVersion);
						add.Attributes.Append(attribute);
					}
				}
			}
			else
			{
				if (nsSupplied)
				{
					refNode = webConfig.SelectSingleNode("//bs:system.web/bs:compilation", nsManager);
				}
				else
				{
					refNode = webConfig.SelectSingleNode("//system.web/compilation");
				}

				if (refNode != null)
				{
					// Without an assemblies section, a new one is created under compilation with
					// all eleven entries.
					XmlElement assemblies = webConfig.CreateElement(string.Empty, "assemblies", ns);
                    int length = dllnamesV3.Length;  
					refNode.AppendChild(assemblies);
					for (int i=0;i < length;i++)
					{
						update = true;
						XmlElement add = webConfig.CreateElement(string.Empty, "add", ns);
						assemblies.AppendChild(add);
						XmlAttribute attribute = webConfig.CreateAttribute(string.Empty, "assembly", string.Empty);
                        attribute.Value = String.Format("{0},Version={1},Culture=neutral,PublicKeyToken=CC4967777C49A3FF", dllnamesV3[i], assemblyVersion);
						add.Attributes.Append(attribute);
					}

				}
			}

			// The file is saved only when an entry was changed or added.
			if (update)
			{
				webConfig.Save(webConfigFileName);
			}
		}

		/// <summary>
		/// Converts each report in rpxFileList, advancing the progress bar once per report. A
		/// failure in one report shows a message and the loop moves on to the next.
		/// </summary>
		internal void ModifyRpx(ProgressBar progressBar)
		{
			try
			{
				int count = this.rpxFileList.Count;
				Report report;
                
				for (int i = 0; i < count; i++)
				{
					report = this.rpxFileList[i] as Report;
					if (report != null)
					{
						try
						{
                            
							report.Modify();
						}
						catch (Exception ex)
						{
							if (this.uiService != null)
							{
								this.uiService.ShowMessage(string.Format(Globals.GetString("REPORTFAILEDTOCONVERT","Exception thrown while converting {0} project {1}"), report.RpxFileName, ex.Message), this.messageBoxCaption);
							}
						}
						
						progressBar.PerformStep();
						// Pumping messages lets the progress bar repaint during this synchronous
						// loop.
						Application.DoEvents();
					}
				}
			}
			catch (Exception ex)
			{
				if (this.uiService != null)
				{
					this.uiService.ShowMessage(Globals.GetString("REPORTFAILEDTOCONVERT","Exception thrown while converting project: ") + ex.Message, this.messageBoxCaption);
				}
			}
		}

		/// <summary>
		/// Converts the reports of a list that does not come from a solution. Nothing happens for a
		/// null or empty list.
		/// </summary>
		public static void Convert(ArrayList list)
		{
			if (list == null || list.Count < 1) {
				return;
			}
			
			foreach (Report r in list)
			{
				try 
				{
					r.ModifyNonVS();
				}
				catch (Exception ex)
				{
					// A failed report keeps the full exception text in Error, and the loop goes on
					// to the next report.
					r.Error = ex.ToString();
				}
			}
		}
		#endregion
	}
}
