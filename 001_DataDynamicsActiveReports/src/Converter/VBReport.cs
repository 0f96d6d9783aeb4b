/*
 * Converts a report layout file and its Visual Basic code-behind, following the same steps as the
 * C# converter but with VB text shapes. GetInintializedComponentText loads the layout into a
 * designer host, emits the type through the VB CodeDom generator, and optionally slices out the
 * field declarations. GetText then cuts the result to the InitializeComponent method. ReplaceText
 * rewrites an existing file: it swaps the base class token, strips the inline XmlLayout string,
 * replaces the old InitializeReport header and body with new text, and renames InitializeReport to
 * InitializeComponent. Methods end at "End Sub" rather than a brace, and the version field picks
 * the resource constructor form.
 */
using System;
using System.Windows.Forms.Design;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.VisualBasic;
using EnvDTE;
using Microsoft.Win32;
using DataDynamics.ActiveReports.Package.Dialogs;
using DataDynamics.ActiveReports.Package;
using VSLangProj;
using CodeNamespace = System.CodeDom.CodeNamespace;

namespace DataDynamics.ActiveReports.Converter
{
	public class VBReport : Report
	{

		#region Constants
		private const string INHERITS = "Inherits";
		/// <summary>
		/// GetText starts its slice at this header, so unlike the C# slice the result includes the
		/// header line.
		/// </summary>
		private const string INITIALIZECOMPONENT_VB = "Private Sub InitializeComponent()";
        /// <summary>
        /// The private form is tried first in ReplaceText, and the public form only when the
        /// private one is absent.
        /// </summary>
        private const string INITIALIZEREPORT_VB1 = "Private Sub InitializeReport()";
        private const string INITIALIZEREPORT_VB2 = "Public Sub InitializeReport()";
		/// <summary>
		/// Bounds both the InitializeReport slice in ReplaceText and the InitializeComponent slice
		/// in GetText; in both, the End Sub itself is left out.
		/// </summary>
		private const string ENDCOMPONENT_VB = "End Sub";
		private const string ENDREGION_VB = "#End Region";
		private const string STARTREGION_VB = "#Region \"ActiveReports Designer generated code\"";
		private const string MEDOT = "Me.";
		/// <summary>
		/// Used when version is not "8.0"; the _2005 form is used when it is.
		/// </summary>
		private const string RESOURCE_VB ="New System.Resources.ResourceManager(GetType("; 
		private const string RESOURCE_VB_2005 ="New System.ComponentModel.ComponentResourceManager(GetType("; 

		#endregion

		#region Constructor

		internal VBReport(string rpxFileName, ProjectItem rpxItem, string version,ServiceContainer svc, IUIService uiService )
			: base(rpxFileName, rpxItem, version, svc, uiService)
		{
		}
        
		public VBReport(string rpxFileName, string codeFile)
			: base(rpxFileName, codeFile)
		{	
		}

		#endregion

		#region Protected Methods
		/// <summary>
		/// Returns the InitializeComponent text from its header up to its last End Sub, with the
		/// field declarations and resource stream in the out parameters. Returns null when no VB
		/// generator is created.
		/// </summary>
		protected override string GetInintializedComponentText(Encoding encoding, string rpxFileName, string codeFileName, bool hasDataSource, string dsTypeName, bool getMemberVariables, out MemoryStream resxMemoryStream, out string memberVariables )
		{
			resxMemoryStream = null;
			memberVariables = string.Empty;

			ConverterDesignerLoader loader = new ConverterDesignerLoader(rpxFileName);

			DesignerHost host = new DesignerHost(svc);

			host.LoadDocument(loader);

			// Load errors are joined one per line into a single ApplicationException.
			if(loader.Errors.Count>0)
			{
				StringBuilder errors = new StringBuilder();
				foreach(string error in loader.Errors)
				{
					errors.AppendFormat("{0}\r\n", error);
				}

				throw new System.ApplicationException( errors.ToString() );
			}

			CodeTypeDeclaration typeDclr = loader.GenerateInitializeComponent(Path.GetFileNameWithoutExtension(codeFileName), false);

			if (typeDclr == null)
			{
				throw new System.ApplicationException(DataDynamics.ActiveReports.Package.Globals.GetString("CouldNotGenerateInitializeComponent", "Couldn't generate Initialize Component" ));
			}

			// Appends Me.ds = CType(Me.DataSource, MyDataSet) (for dsTypeName "MyDataSet") as the
			// last statement of InitializeComponent, after every control is built.
			if (hasDataSource)
			{
				foreach(CodeTypeMember typeMember in typeDclr.Members )
				{
					if (typeMember is CodeMemberMethod)
					{
						CodeMemberMethod method = typeMember as CodeMemberMethod;
						if (method.Name.CompareTo("InitializeComponent")==0)
						{
							CodeFieldReferenceExpression ds = new CodeFieldReferenceExpression(new CodeThisReferenceExpression(),"ds");
							CodeExpression dataSource = new CodeFieldReferenceExpression(new CodeThisReferenceExpression(), "DataSource");
							CodeExpression cast = new CodeCastExpression(dsTypeName, dataSource);

							CodeAssignStatement assignStatement = new CodeAssignStatement(ds, cast);
							method.Statements.Add(assignStatement);
						}
					}
				}
			}

			CodeGeneratorOptions opts = new System.CodeDom.Compiler.CodeGeneratorOptions();

			opts.BracingStyle = "C";
			opts.ElseOnClosing = false;
			opts.IndentString = "    ";
			opts.BlankLinesBetweenMembers = false;

			CodeCompileUnit unit = new CodeCompileUnit();
			CodeNamespace ns = new CodeNamespace("ARTemp");
			unit.Namespaces.Add(ns);
			ns.Types.Add(typeDclr);

			ICodeGenerator generator = new VBCodeProvider().CreateGenerator();

			if (generator ==null)
			{
				return null;
			}	

			// generate regular code not resource stuff
			MemoryStream initializeComponentMS = new MemoryStream();

			StreamWriter writer = new StreamWriter(initializeComponentMS, encoding );
			
			generator.GenerateCodeFromCompileUnit(unit, writer, opts);
			// Flush before rewinding so the reader sees all generated text. Closing the writer
			// afterwards also closes the memory stream, so nothing reads from it again.
			writer.Flush();
			initializeComponentMS.Position = 0;

			StreamReader reader = new StreamReader(initializeComponentMS, encoding);
			string text = reader.ReadToEnd();
			reader.Close();
			writer.Close();

			if (text == null)
				throw new System.ApplicationException("Text returned null for intialize component 1");

			DesignerSerializationManager ser = loader.GetService(typeof(IDesignerSerializationManager)) as DesignerSerializationManager;
			if (ser != null)
				ser.Terminate(null);

			// This is where the resources are generated into a memory stream...
			resxMemoryStream = loader.GenerateResources();
			// Field declarations are the text between "Class Name Inherits Base" plus the
			// whitespace after it and the whitespace before the InitializeComponent header. A
			// header ending at 90 and a method match at 400 give a 310-character slice.
			if (getMemberVariables)
			{
				Match m = Regex.Match(text,@"(Class)\s+(?<ClassName>\w+)\s*(Inherits)\s*(?<TypeName>\S+)\s+");
				if (m.Success)
				{
					Match m1 = Regex.Match(text,@"\s+(Private|Public)\s+(Sub InitializeComponent())");
					
					if (m1.Success)
					{
						int startMemberVar = m.Index + m.Length;
						int endMemberVar = m1.Index;
						memberVariables = text.Substring(startMemberVar, endMemberVar-startMemberVar);
					}
				}
			}

			// Must run after the field slice above, which needs the class header that GetText cuts
			// away.
			text = this.GetText(text);

			#region cleanup

			// Cleanup failures are swallowed so the text is still returned. The returned resource
			// stream is closed too, and MemoryStream.ToArray still works on it after that.
			try
			{
				if(loader!=null)
					loader.Dispose();

				if (host!=null)
				{
					if (host.RootComponent!=null)
						host.DestroyComponent(host.RootComponent);

					host.Dispose();
				}	
				if (initializeComponentMS!=null)
					initializeComponentMS.Close();
			
				if (resxMemoryStream!=null)
					resxMemoryStream.Close();
			}
			catch
			{}
			#endregion

			return text;
		}

		/// <summary>
		/// Rewrites an existing VB report file around the new designer text in replaceText; each
		/// step works on the output of the one before it.
		/// </summary>
		protected override string ReplaceText(string code, string replaceText)
		{
			int endComponentIndex = 0;
			int start = -1;
            Regex regex = null;
            // Matches the first Public Class that inherits ActiveReport or its full name. start
            // sits three characters before the base name, so the AR1-then-AR2 search covers the
            // space after Inherits: a base name at 80 starts the search at 77. The token found
            // becomes REPLACE_AR unless the next character is '3'.
            regex = new Regex(@"(Public)\s+(Class)\s+(?<ClassName>\S+).*(Inherits)\s+(?<BaseClass>ActiveReport|DataDynamics.ActiveReports.ActiveReport)", RegexOptions.Singleline | RegexOptions.IgnoreCase | RegexOptions.ExplicitCapture | RegexOptions.IgnorePatternWhitespace);
            Match match = regex.Match(code);
            if (match.Success && match.Groups["BaseClass"].Success)
            {
                start = match.Groups["BaseClass"].Index - 3;
            }
          	StringBuilder sb = new StringBuilder(code);
			
			if (start != -1)
			{
				int baseClassIndex = code.IndexOf(AR1, start);
				if (baseClassIndex == -1)
                {
                    baseClassIndex = code.IndexOf(AR2, start);
					if (baseClassIndex != -1)
                    {
                        //for namespace - for variables not getting replaced
                        int nextIndex = baseClassIndex + AR2.Length;
                        if (!(code.Length > nextIndex && code[nextIndex] == '3'))
                        {
                            sb.Remove(baseClassIndex, AR2.Length);
                            sb.Insert(baseClassIndex, REPLACE_AR);
                        }
                       
                    }
						
                }
				else
                {
                    //for namespace - for variables not getting replaced
                    int nextPos = baseClassIndex + AR1.Length;
                    if (!((code.Length > nextPos) && (code[nextPos] == '3')))
                    {

                        sb.Remove(baseClassIndex, AR1.Length);
                        sb.Insert(baseClassIndex, REPLACE_AR);
                    }
                        
                }
					
			}
			code = sb.ToString();

			// Now we need to find the xmlLayout text and remove it
			int xmlStartIndex=code.IndexOf("Me.XmlLayout = \"");

			if (xmlStartIndex!=-1)
			{
				int xmlEndIndex = code.IndexOf(">\"", xmlStartIndex);

				if (xmlEndIndex!=-1)
				{
					// we add 2 because that is the length of the characters we need to remove
					xmlEndIndex +=2;
				
					code = code.Substring(0, xmlStartIndex) + code.Substring(xmlEndIndex,code.Length - xmlEndIndex);
				}
			}

			// Get old InitializeReport() code
            int initReportStart = code.IndexOf(INITIALIZEREPORT_VB1);
            if (initReportStart == -1)
            {
                initReportStart = code.IndexOf(INITIALIZEREPORT_VB2);
            }
            if (initReportStart != -1)
            {
                endComponentIndex = code.IndexOf(ENDCOMPONENT_VB, initReportStart);
            }
			int initReportLen = endComponentIndex - initReportStart  ;
			string oldText = string.Empty;
			if (initReportStart != -1 && endComponentIndex != -1 && endComponentIndex > initReportStart)
			{
				// initReportLen should not include the \r\n 
				oldText = code.Substring(initReportStart, initReportLen) ; 
			}
			

			string eventText = string.Empty;

			if (eventText != string.Empty)
			{
				replaceText = replaceText.Insert(replaceText.Length - 2, eventText );
			}

			if (oldText != null && oldText != string.Empty)
			{
                // A trailing \r\n\t or \r\n is trimmed so the line break and indent before End Sub
                // survive the replacement. For a 200-character oldText ending in \r\n\t, only the
                // first 197 characters are replaced.
                if (oldText.EndsWith("\r\n\t") || oldText.EndsWith("\r\n"))
                {
                    // Remove \r\n
                    if (oldText.EndsWith("\r\n\t"))
                        oldText = oldText.Substring(0, oldText.Length - 3);
                    else
                        oldText = oldText.Substring(0, oldText.Length - 2);
                }
				// Replace swaps every occurrence of oldText in the file.
				code = code.Replace(oldText, replaceText);
			}

			// Here we rename all InitializeReport() calls to be InitializeComponent().  This is
			// because we know that the developer will not be calling this function directly
			// anymore
			code = code.Replace("InitializeReport", "InitializeComponent");

			// FETCHDATA_1 is replaced before FETCHDATA_2 is searched for, so the second search
			// sees the first replacement's output.
			int fdIndex = code.IndexOf(FETCHDATA_1);
			if (fdIndex != -1)
			{
				code = code.Replace(FETCHDATA_1, FETCHDATA_1_REP);
			}
			fdIndex = code.IndexOf(FETCHDATA_2);
			if (fdIndex != -1)
			{
				code = code.Replace(FETCHDATA_2, FETCHDATA_2_REP);
			}

            return code;
        }

        /// <summary>
        /// Modified to check whether the correct version is found in code and replaces the RESOURCE tag with the correct version
        /// </summary>
        protected override string ReplaceClassName(string code, string className)
		{
			// oldText runs from the prefix through the first ')' after it; the second search
			// starts on that same ')' and finds it again. For "New
			// System.Resources.ResourceManager(GetType(OldRpt))", the text up to "OldRpt)" becomes
			// "...GetType(NewRpt)" and the outer ')' stays, giving "...GetType(NewRpt))". Without
			// the prefix or a ')', the code comes back unchanged.
			int index=0;
            if(version == "8.0")
            {
                index = code.IndexOf(RESOURCE_VB_2005);
                if (index == -1)
                    return code;
            }
            else
            {
                index = code.IndexOf(RESOURCE_VB);
                if (index == -1)
                    return code;
            }
            int parenIndex;
			parenIndex = code.IndexOf(')', index);
			if (parenIndex == -1)
				return code;
			parenIndex = code.IndexOf(')', parenIndex);
			if (parenIndex == -1)
				return code;
			if (index == -1 && parenIndex == -1)
				return code;
			string newText = string.Empty;
			string oldText = string.Empty;
			//replace RESOURCE tag with the correct version (may not be required)
            if(version == "8.0" )
            {
				newText = RESOURCE_VB_2005 + className + ")";
				oldText = code.Substring(index, parenIndex - index + 1);
            }
            else
            {
                newText = RESOURCE_VB + className + ")";
                oldText = code.Substring(index, parenIndex - index + 1);
            }

			if (oldText != string.Empty && oldText != null)
			{
				code = code.Replace(oldText, newText);
			}
	
			return code;
        }

		/// <summary>
		/// Returns the name from the first "Class Name Inherits" declaration. It does so only when
		/// the version's resource constructor prefix appears, and returns empty otherwise.
		/// </summary>
		protected override string FindClassName(string code)
		{
            if(version == "8.0")
            {
                if (code.IndexOf(RESOURCE_VB_2005) == -1)
                    return string.Empty;
            }
            else
            {
                if (code.IndexOf(RESOURCE_VB) == -1)
                    return string.Empty;
            }
			Match m = Regex.Match(code,@"(Class)\s+(?<ClassName>\w+)\s*(Inherits)");
			if (m.Success && m.Groups["ClassName"].Success)
				return m.Groups["ClassName"].Value;
			return string.Empty;
		}

		/// <summary>
		/// LastIndexOf searches backward from the end of the text over the span after the header,
		/// so endIndex is the last End Sub in the text. With the header at 300 and the last End Sub
		/// at 1200, the result is 900 characters that keep the header but drop End Sub. If either
		/// is missing, the result is empty.
		/// </summary>
		protected override string GetText(string text)
		{
			int endIndex = -1;
			int index = text.IndexOf(INITIALIZECOMPONENT_VB);
			if (index != -1)
			{
				endIndex = text.LastIndexOf(ENDCOMPONENT_VB, text.Length - 1, text.Length - 1 - index);
			}
			string code = string.Empty;
			if (index != -1 && endIndex != -1 && endIndex > index)
			{
				code = text.Substring(index, endIndex-index );
			}
			
			return code;
		}

		/// <summary>
		/// Writes a VB code file from the embedded template beside the layout file and returns its
		/// path, with the filled text in code. "Reports\My Report.rpx" with namespace App gives
		/// "Reports\My_Report.vb". Returns empty if the template resource is missing.
		/// </summary>
		protected override string GenDefaultCodeFile(Encoding encoding, string rpxFileName, string nameSpace, out string code)
		{
			code = string.Empty;
			string fileName = Path.GetFileNameWithoutExtension(rpxFileName);

			fileName = fileName.Replace(' ', '_');
			string dirName = Path.GetDirectoryName(rpxFileName);

			// As in the C# converter, spaces in the file name become '_' in the class and file
			// name. The existing file is overwritten.
			Stream stream = this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.ActiveReports.Package.Resources.ActiveReport.vb");
			if(stream == null)
				return string.Empty;

			StreamReader reader = new StreamReader(stream, encoding);
			code = reader.ReadToEnd();

			code = code.Replace("[!output SAFE_NAMESPACE_NAME]", nameSpace);
			code = code.Replace("[!output SAFE_CLASS_NAME]", fileName);
			string outFile = string.Format("{0}\\{1}.vb", dirName, fileName);
			
			FileStream fs = new FileStream(outFile, FileMode.Create, FileAccess.Write, FileShare.None);
			BinaryWriter writer = new BinaryWriter(fs, encoding );

			// BinaryWriter writes the encoded characters straight to fs with no length prefix;
			// closing fs flushes them to disk.
			writer.Write(code.ToCharArray());
			fs.Close();
			return outFile;
		}

		protected override string FindEventsInOldCode(string oldCode)
		{
			// not needed for VB, as the events are not within the Initialize function
			//and not used by this importer at the moment

			return string.Empty;
		}
        
        #endregion

	}
}
