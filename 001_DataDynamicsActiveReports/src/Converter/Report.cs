/*
 * Rewrites a report's code-behind file so that its generated initialization code, field
 * declarations and class name come from the report layout (rpx) file. The C# and VB subclasses
 * supply the language-specific text. GetReport picks the subclass from the project's code-model
 * language, and the constructor takes the layout item's first child as the code file. Modify works
 * inside the EnvDTE project model: it backs up both files as ".old", rebuilds the code text,
 * deletes the old project items, writes and re-adds the code file, then attaches any generated
 * .resx. ModifyNonVS performs the same text rewrite on plain files without touching project items.
 */
using System;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Microsoft.Win32;
using VSLangProj;
using EnvDTE;

using XML = System.Xml;
using CodeDom = System.CodeDom;
using DataDynamics.ActiveReports.Design;

namespace DataDynamics.ActiveReports.Converter
{	
	/// <summary>
	/// Shared state lives in the protected fields, set by the constructors and by Modify;
	/// subclasses supply only the text transforms declared abstract below.
	/// </summary>
	public abstract class Report : IDisposable
	{
		#region Fields

		/// <summary>
		/// Old report type names (AR1, AR2 and the two FETCHDATA names) are paired with the names
		/// that replace them (REPLACE_AR and the _REP constants).
		/// </summary>
		protected const string	AR1					= "ActiveReport";
		protected const string	AR2					= "DataDynamics.ActiveReports.ActiveReport";
		protected const string	REPLACE_AR			= "DataDynamics.ActiveReports.ActiveReport3";
		
		protected const string	FETCHDATA_1			= "DataDynamics.ActiveReports.ActiveReport.FetchEventArgs";
		protected const string	FETCHDATA_2			= "DataDynamics.ActiveReports.ActiveReport.FetchEventHandler";
		protected const string	FETCHDATA_1_REP		= "DataDynamics.ActiveReports.ActiveReport3.FetchEventArgs";
		protected const string	FETCHDATA_2_REP		= "DataDynamics.ActiveReports.ActiveReport3.FetchEventHandler";

		private string			error;

		protected VSLangProj.VSProject			vsProject;
		protected EnvDTE.Project				project;
		protected EnvDTE.ProjectItem			rpxItem, codeItem;
		/// <summary>
		/// version starts at "7.1", but every constructor that takes a version overwrites it.
		/// </summary>
		protected string						rpxFileName, codeFileName, version = "7.1";
		protected ServiceContainer				svc;
		protected IUIService					uiService;
		/// <summary>
		/// Set only when the containing project's Kind matches the GUID checked in the constructor;
		/// when true, resx files go to an App_GlobalResources folder instead of under the code
		/// item.
		/// </summary>
		protected bool							vs2005WebProject = false;
		#endregion
		#region Abstract Methods
		
		/// <summary>
		/// As Modify uses it, this returns the new initialization code and hands back a resx stream
		/// that may be null. When getMemberVariables is true it also fills memberVariables with
		/// field declarations to insert into the class.
		/// </summary>
		protected abstract string GetInintializedComponentText(Encoding encoding, 
			string rpxFileName, string codeFileName, bool hasDataSource, 
			string dsTypeName, bool getMemberVariables, out MemoryStream resxMemoryStream, out string memberVariables);
		
		protected abstract string ReplaceText(string code, string replaceText);
		
		protected abstract string ReplaceClassName(string code, string className);
		
		protected abstract string FindClassName(string code);
		
		protected abstract string GetText(string text);
		
		/// <summary>
		/// Called only when no code file exists; it returns the path of the file it created and
		/// passes that file's text back through code.
		/// </summary>
		protected abstract string GenDefaultCodeFile(Encoding encoding, string rpxFileName, string nameSpace, out string code);

		protected abstract string FindEventsInOldCode(string oldCode);

		#endregion
		#region Properties

		public string RpxFileName
		{
			get
			{
				return rpxFileName;
			}
		}
		
		#endregion

		#region Constructors

		/// <summary>
		/// The switch compares the project's code-model language GUID: one value yields
		/// CSharpReport, the other VBReport, and any other language throws ApplicationException.
		/// </summary>
		internal static Report GetReport(string rpxFileName, ProjectItem rpxItem, 
			string version, ServiceContainer svc, IUIService uiService)
		{
			switch(rpxItem.ContainingProject.CodeModel.Language)
			{
				case "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}":
					return new CSharpReport(rpxFileName, rpxItem, version, svc, uiService);					
				case "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}":
					return new VBReport(rpxFileName, rpxItem,version, svc, uiService);
				default:					
					throw(new System.ApplicationException("Language currently not supported."));
			}
		}

		/// <summary>
		/// Replaces the code item the constructor picked with the one passed in; codeFileName is
		/// taken from it only when it is not null.
		/// </summary>
		internal static Report GetReport(string rpxFileName, ProjectItem rpxItem, ProjectItem codeItem, 
			string version, ServiceContainer svc, IUIService uiService)
		{
			Report report = GetReport(rpxFileName, rpxItem, version, svc, uiService);
			report.codeItem = codeItem;

			if(codeItem != null)
				report.codeFileName = codeItem.get_FileNames(0);
			
			return report;
		}

		internal Report(string rpxFileName, ProjectItem rpxItem, string version, ServiceContainer svc, IUIService uiService)
		{
			this.rpxFileName = rpxFileName;
			this.rpxItem = rpxItem;
			// Kind is upper-cased before the comparison, so a lower-case GUID reported by the
			// project still matches.
			if(this.rpxItem != null && this.rpxItem.ContainingProject != null)
				vs2005WebProject = (this.rpxItem.ContainingProject.Kind.ToUpper().CompareTo("{E24C65DC-7377-472B-9ABA-BC803B73C61A}") == 0);

			// vsProject is null when the project object is not a VSLangProj project, since the as
			// cast does not throw.
			this.vsProject = this.rpxItem.ContainingProject.Object as VSLangProj.VSProject;
			this.uiService = uiService;
			this.version = version;
			this.svc = svc;
			
			// Only the first child item is used as the code file, because the loop breaks after
			// one pass. A layout item with no children leaves codeFileName null, so Modify
			// generates a default file.
			if(this.rpxItem.ProjectItems != null)
			{
				foreach(ProjectItem item in this.rpxItem.ProjectItems)
				{
					this.codeFileName = item.get_FileNames(0);
					this.codeItem = item;
					break;
				}
			}
		}

		/// <summary>
		/// Sets only the two file names and leaves the EnvDTE fields null, so this instance suits
		/// ModifyNonVS but not Modify, which dereferences rpxItem.
		/// </summary>
		public Report(string rpxFileName, string codeFileName)
		{		
			this.rpxFileName = rpxFileName;
			this.codeFileName = codeFileName;
		}

		#endregion
		#region Implementation of IDisposable
		/// <summary>
		/// Drops references only; nothing is closed or released here.
		/// </summary>
		public void Dispose()
		{
			vsProject = null;
			project = null;
			rpxItem = null;
			rpxFileName = null;
			codeItem = null;
			codeFileName = null;
		}
		#endregion
		#region Properties

		public string Error
		{
			get
			{
				return error;
			}
			set
			{
				error = value;
			}
		}

		#endregion
		#region Methods
		
		internal void Modify()
		{
			Modify(Encoding.Default);
		}
		/// <summary>
		/// Order matters here: the backups are taken before the project items are deleted, and the
		/// code file is written to disk before AddFromFile adds it back.
		/// </summary>
		internal void Modify(Encoding encoding)
		{
			string rpxPath = Path.GetDirectoryName(rpxFileName);
			string language = rpxItem.ContainingProject.CodeModel.Language;
			project = rpxItem.ContainingProject;
			
			string codeFile = codeFileName;
			string code = string.Empty;

			// With no code file, the project's DefaultNamespace property is read; any failure, or
			// a missing property, keeps "Default".
			if (codeFile == default(string))
			{
				string nameSpace = "Default";
				try
				{
					EnvDTE.Property prop = rpxItem.ContainingProject.Properties.Item("DefaultNamespace");
					if (prop != default(EnvDTE.Property))
						nameSpace = prop.Value as string;
				}
				catch
				{
				}
				codeFileName = codeFile = GenDefaultCodeFile(encoding, rpxFileName, nameSpace, out code);
			}
			else
			{
				var	reader	= new StreamReader(codeFileName, encoding);
				code		= reader.ReadToEnd();
				reader.Close();
			}
			//Backup codeFile
			File.Copy(codeFile, codeFile + ".old", true);
			//Backup rpx file
			File.Copy(rpxFileName, rpxFileName + ".old", true);

			string initCode = string.Empty;
			MemoryStream mms = null;			
			//Search for the definition of ds member variable
			string dsTypeName = string.Empty;
			bool hasDataSource = false;
			Regex rx = null;
			// For C#, "public DataSet ds = null;" matches with TypeName "DataSet", which is passed
			// on as dsTypeName with hasDataSource set to true.
			if(this is CSharpReport)
				rx = new Regex("(public)\\s+(?<TypeName>\\S+)\\s*ds\\s*=\\s*null;");
			else if (this is VBReport)
				rx = new Regex("(Public)\\s+ds\\s*As\\s*(?<TypeName>\\S+)\\s*=\\s*Nothing");
			
            if(rx != null)
            {
                Match m = rx.Match(code);
                if(m.Success && m.Groups["TypeName"].Success)
                {
                    dsTypeName = m.Groups["TypeName"].Value;
                    hasDataSource = true;
                }
            }
			
			//determine if there is a member variable in the recompiled code document
			bool getMemberVariable = false;
			// getMemberVariable becomes true if the code already holds a private field, checked
			// first with an initializer and then without one. When none is found, the generator is
			// asked to produce declarations.
			if(this is CSharpReport)
				rx = new Regex("(private)\\s+(?<TypeName>\\S+)\\s*(?<MemberVariable>\\S+)\\s*=\\s*null;");
			else if (this is VBReport)
				rx = new Regex("(Private)\\s+(WithEvents)\\s+(?<MemberVariable>\\S+)\\s*As\\s*(?<TypeName>\\S+)\\s*=\\s*Nothing");
			
			// The whole rewrite runs only when the instance is CSharpReport or VBReport; for any
			// other type the code text is written back unchanged.
			if(rx != null)
			{
				Match m = rx.Match(code);
				if(m.Success)
				{
					getMemberVariable = true;
				}
				else
				{
					if(this is CSharpReport)
						rx = new Regex("(private)\\s+(?<TypeName>\\S+)\\s*(?<MemberVariable>\\S+);");
					else if (this is VBReport)
						rx = new Regex("(Private)\\s+(?<MemberVariable>\\S+)\\s*As\\s*(?<TypeName>\\S+)");
					
					if(rx != null)
					{
						m = rx.Match(code);
						if(m.Success)
						{
							getMemberVariable = true;
						}
					}
				}
				
				string memberVariables = string.Empty;
				initCode = GetInintializedComponentText(
					encoding, rpxFileName, codeFile, hasDataSource, 
					dsTypeName, !getMemberVariable, out mms, out memberVariables);
				
				code = ReplaceText(code, initCode);

				// Declarations go right after the first match. For "class MyReport : ActiveReport
				// {" that is just past the brace and any whitespace after it; in VB it is after
				// the designer region line.
				if(!getMemberVariable)
				{
					if(this is CSharpReport)
						rx = new Regex("(class)\\s+(?<ClassName>\\w+)\\s*:\\s*(?<BaseClass>\\S+)\\s*({)\\s*");
					else
						rx = new Regex("(#Region \"ActiveReports Designer generated code\")\\s*");
					if(rx != null)
					{
						m = rx.Match(code);
						if(m.Success)
							code = code.Insert(m.Index + m.Length, memberVariables + "\r\n\r\n\t\t");
					}
				}
			
				// When FindClassName returns an empty name, the code is left as is.
				string className = FindClassName(code);
				if(className != string.Empty)
				{
					code = ReplaceClassName(code, className);
				}
			}

				
			//delete the old files
			if (codeItem != null)
				codeItem.Delete();
			
			//Delete old rpx				
			rpxItem.Delete();
							
			//now write the new code file
			FileStream fileStream = new FileStream(codeFile, FileMode.Create, FileAccess.Write, FileShare.None);
			// The old project items were deleted just above, so this write recreates the file at
			// the same path before it is added back to the project.
			TextWriter textWriter = new StreamWriter(fileStream, Encoding.Default);
			textWriter.Write(code);
			textWriter.Flush();
			fileStream.Close();
			
			//Add the code to project
			ProjectItem newCodeItem = project.ProjectItems.AddFromFile(codeFile);

			// Any failure while attaching the resx is swallowed, so the converted code file stays
			// in place. Web projects put the file in App_GlobalResources only if that folder
			// exists; other projects nest it under the new code item.
			try
			{
				if(mms != null)
				{
					string resxFile = GetResourceFile(codeFileName, mms);
					if(resxFile != string.Empty)
					{
	                    if (vs2005WebProject)
	                    {
	                        ProjectItem appGloablResourceFolder = DTEHelper.GetProjectItem(project.ProjectItems, "App_GlobalResources");
	                        if (appGloablResourceFolder != null)
	                            appGloablResourceFolder.ProjectItems.AddFromFile(resxFile);
	                    }
	                    else
	                    {
	                        newCodeItem.ProjectItems.AddFromFile(resxFile);
	                    }
					}
					mms.Close();
				}
			}
			catch (System.Exception)
			{}
		}
		
		internal void ModifyNonVS()
		{
			ModifyNonVS(Encoding.Default);
		}
		internal void ModifyNonVS(Encoding encoding)
		{
			string codeFile = null;
			string rpxFile = null;
			string codeText = string.Empty;			
			string path = string.Empty;
			try
			{
				path = Path.GetDirectoryName(rpxFileName);
				codeText = string.Empty;
				codeFile = codeFileName;
				if(codeFile == null)
					return;
				StreamReader sr = new StreamReader(codeFileName, Encoding.Default);
				codeText = sr.ReadToEnd();

				sr.Close();
				
				//Backup the code file and the rpx file
				codeFile = path + "\\" + "tempCode";
				rpxFile = path + "\\" + "tempRpx";
                
				File.Copy(this.codeFileName, codeFile, true);
				File.Copy(this.rpxFileName, rpxFile, true);
				File.Copy(codeFile, this.codeFileName + ".old", true);
				File.Copy(rpxFile, rpxFileName + ".old", true);
				File.Delete(codeFile);
				File.Delete(rpxFile);
				
				string initCode = string.Empty;
				MemoryStream mms = null;
			
				//Search for the definition of ds member variable
				string dsTypeName = string.Empty;
				bool hasDataSource = false;
				// The ds field pattern is chosen by subclass, as in Modify.
				Match m = Regex.Match(codeText, (this is VBReport) ? "(Public)\\s+ds\\s*As\\s*(?<TypeName>\\S+)\\s*=\\s*Nothing" : "(public)\\s+(?<TypeName>\\S+)\\s*ds\\s*=\\s*null;");
				if(m.Success && m.Groups["TypeName"].Success)
				{
					dsTypeName = m.Groups["TypeName"].Value;
					hasDataSource = true;
				}

				//determine if there is a member variable in the recompiled code document
				Regex rx = null;
				bool getMemberVariable = false;
				// Unlike Modify, only fields with an initializer are checked here, there is no
				// fallback pattern, and the VB pattern has no WithEvents.
				if(this is CSharpReport)
					rx = new Regex("(private)\\s+(?<TypeName>\\S+)\\s*(?<MemberVariable>\\S+)\\s*=\\s*null;");
				else if (this is VBReport)
					rx = new Regex("(Private)\\s+(?<MemberVariable>\\S+)\\s*As\\s*(?<TypeName>\\S+)\\s*=\\s*Nothing");
				
				if(rx != null)
				{
					m = rx.Match(codeText);
					if(m.Success)
						getMemberVariable = true;
				}

				string memberVariables = string.Empty;
				initCode = GetInintializedComponentText(encoding, 
					rpxFileName, codeFileName, 
					hasDataSource, dsTypeName, !getMemberVariable, out mms, out memberVariables);
				
				//Replace existing initalize method in code
				codeText = ReplaceText(codeText, initCode);
				if(!getMemberVariable)
				{
					if(this is CSharpReport)
						rx = new Regex("(class)\\s+(?<ClassName>\\w+)\\s*:\\s*(?<BaseClass>\\S+)\\s*({)\\s*");
					else
						rx = new Regex("(#Region \"ActiveReports Designer generated code\")\\s*");
					if(rx != null)
					{
						m = rx.Match(codeText);
						if(m.Success)
							codeText = codeText.Insert(m.Index + m.Length, memberVariables + "\r\n\r\n\t\t");
					}
				}

				string className = FindClassName(codeText);
				if(className != string.Empty)
				{
					codeText = ReplaceClassName(codeText, className);
				}

				//now write the new code file
				FileStream fileStream = new FileStream(codeFileName, FileMode.Create, FileAccess.Write, FileShare.None);
				TextWriter textWriter = new StreamWriter(fileStream, Encoding.Default);
				textWriter.Write(codeText);
				textWriter.Flush();
				fileStream.Close();

				// The resx is written beside the code file; its returned path is not needed here,
				// and errors are ignored.
				try
				{
					if(mms != null)
						GetResourceFile(codeFileName, mms);
				}
				catch (System.Exception)
				{}
			}
			catch(System.Exception e)
			{
				// Any other failure ends the conversion with a message, shown through the UI
				// service when one was supplied and otherwise in a message box.
				if(uiService != null)
					uiService.ShowMessage("Exception thrown while converting project: " + e.Message, "ActiveReports Report Converter");
				else
					MessageBox.Show("Exception thrown while converting project: " + e.Message, "ActiveReports Report Converter");
			}
		}
		/// <summary>
		/// Returns the path written, or an empty string when the stream is null or empty or the
		/// write fails. For example, "C:\r\Rep.cs" yields "C:\r\Rep.resx".
		/// </summary>
		protected string GetResourceFile(string codeFileName, MemoryStream mms)
		{
			if(mms == null)
				return string.Empty;

			byte[] bytes = mms.ToArray();

			if (bytes.Length == 0)
			{
				return string.Empty;
			}
			
			//Write the file to disk
			string directory = System.IO.Path.GetDirectoryName(codeFileName);
			string fileName = System.IO.Path.GetFileNameWithoutExtension(codeFileName);
			FileStream fileStream;
			fileName = directory + System.IO.Path.DirectorySeparatorChar + fileName + ".resx";
			try
			{
				// For web projects the folder is created when missing, and the file goes to the
				// project's FileName followed by "App_GlobalResources" and "\Rep.resx". If the
				// folder still cannot be obtained, the path is returned without writing anything.
				if(vs2005WebProject)
				{
					ProjectItem appGloablResourceFolder = DTEHelper.GetProjectItem(project.ProjectItems, "App_GlobalResources");
					if(appGloablResourceFolder == null)
						appGloablResourceFolder = project.ProjectItems.AddFolder("App_GlobalResources", "");
					if(appGloablResourceFolder == null)
						return fileName;
					fileName = project.FileName + "App_GlobalResources" + fileName.Substring(fileName.LastIndexOf('\\'), fileName.Length - fileName.LastIndexOf('\\'));
				}
				// An existing file is opened with Truncate so that no old bytes remain past the
				// new length.
				if(File.Exists(fileName))
					fileStream = new System.IO.FileStream(fileName, System.IO.FileMode.Truncate, System.IO.FileAccess.Write, System.IO.FileShare.None);
				else
					fileStream = new System.IO.FileStream(fileName, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None);
				
				fileStream.Write(bytes, 0, bytes.Length);
                fileStream.Flush();
				fileStream.Close();
			}
			catch(System.Exception)
			{
				fileName = string.Empty;
			}
			return fileName;
		}
		/// <summary>
		/// Scans backward from the last character and returns the index of the third '}' found. For
		/// "a}b}c}" the braces sit at indexes 5, 3 and 1, so it returns 1. With fewer than three
		/// braces it returns 0, and index 0 itself is never examined.
		/// </summary>
		protected int FindEndOfInitializeComponent(string code, int startIndex)
		{
			//starting from the end, find the 3rd "}"
			int returnIndex = 0;
			int closeBracketCounter = 0;
			int codeLength = code.Length;

			for(int i = codeLength-1; i > 0; --i)
			{
				if(code[i] == '}')
				{
					closeBracketCounter++;
				}
				if(closeBracketCounter == 3)
				{
					returnIndex = i;
					break;
				}
			}
			return returnIndex;
		}
		/// <summary>
		/// Because of the Conditional attribute, calls to this method are removed unless DEBUG is
		/// defined.
		/// </summary>
		[System.Diagnostics.Conditional("DEBUG")]
		private void ShowMessageBox(string text, string caption)
		{
			if(this.uiService != null)
				this.uiService.ShowMessage(text, caption);
		}
		#endregion
		/// <summary>
		/// Returns the layout file path, which becomes null after Dispose.
		/// </summary>
		public override string ToString()
		{
			return this.rpxFileName;
		}
	}
}
