/*
 * Converts a report layout file and its C# code-behind into designer-style code.
 * GetInintializedComponentText loads the layout into a designer host, emits the type through the
 * C# CodeDom generator, optionally slices out the generated field declarations and resources, and
 * cuts the result down to the InitializeComponent body with GetText. ReplaceText rewrites an
 * existing code file: it swaps the base class token, strips the inline XmlLayout string, and puts
 * new text in place of the old InitializeReport body while carrying its event hookups over through
 * FindEventsInOldCode. It then renames InitializeReport to InitializeComponent. ReplaceClassName
 * and FindClassName work on the resource manager constructor, whose form is chosen by the version
 * field.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.CSharp;
using EnvDTE;
using Microsoft.Win32;
using DataDynamics.ActiveReports.Package.Dialogs;
using DataDynamics.ActiveReports.Package;
using VSLangProj;
using CodeNamespace = System.CodeDom.CodeNamespace;

namespace DataDynamics.ActiveReports.Converter
{
	/// <summary>
	/// C# form of the Report conversion steps; each override matches the text shapes that the C#
	/// CodeDom generator writes and that C# report code uses.
	/// </summary>
	public class CSharpReport : Report
	{
		#region Constants

		/// <summary>
		/// Header searched by GetText; the body is taken from the first '{' after it, so the header
		/// itself is left out of the result.
		/// </summary>
		private const string INITIALIZECOMPONENT_CSHARP = "private void InitializeComponent()";
        /// <summary>
        /// InitializeReport headers used in ReplaceText: the private form is tried first, and the
        /// public form only when the private one is absent.
        /// </summary>
        private const string INITIALIZEREPORT_CSHARP1 = "private void InitializeReport()";
        private const string INITIALIZEREPORT_CSHARP2 = "public void InitializeReport()";
		private const string STARTREGION = "#region ActiveReports Designer generated code";
		protected const string ENDREGION = "#endregion";
		private const string THISDOT = "this.";
		/// <summary>
		/// Resource manager constructor prefixes; ReplaceClassName and FindClassName use the _2005
		/// form when version is "8.0" and this one otherwise.
		/// </summary>
		private const string RESOURCE_CS = "new System.Resources.ResourceManager(typeof("; 
		private const string RESOURCE_CS_2005 = "new System.ComponentModel.ComponentResourceManager(typeof("; 
		private const string COLON = ":";
		private const char openBrace = '{';
		private const char closeBrace = '}';

		#endregion

		#region Constructor

		/// <summary>
		/// version is read later by ReplaceClassName and FindClassName, and svc backs the
		/// DesignerHost built in GetInintializedComponentText.
		/// </summary>
		internal CSharpReport(string rpxFileName, ProjectItem rpxItem, string version, ServiceContainer svc, IUIService uiService  )
			: base(rpxFileName, rpxItem, version, svc, uiService)
		{
            
		}

		public CSharpReport(string rpxFileName, string codeFile)
			: base(rpxFileName, codeFile)
		{
		}
		#endregion


		#region Protected Methods

		/// <summary>
		/// Returns only the InitializeComponent body as C# text, from its opening brace to its
		/// closing brace. The generated field declarations and the resource stream come back
		/// through the out parameters. Returns null if no C# generator is created.
		/// </summary>
		protected override string GetInintializedComponentText(Encoding encoding, string rpxFileName, string codeFileName, bool hasDataSource, string dsTypeName, bool getMemberVariables, out MemoryStream resxMemoryStream, out string memberVariables )
		{
			resxMemoryStream = null;
			memberVariables = string.Empty;
			ConverterDesignerLoader loader = new ConverterDesignerLoader(rpxFileName);

			DesignerHost host = new DesignerHost(svc);

			host.LoadDocument(loader);

			// Load errors are joined one per line into a single ApplicationException, and the host
			// is disposed before throwing.
			if(loader.Errors.Count>0)
			{
				StringBuilder errors = new StringBuilder();
				foreach(string error in loader.Errors)
				{
					errors.AppendFormat("{0}\r\n", error);
				}

				host.Dispose();
				throw new System.ApplicationException( errors.ToString() );
			}

			CodeTypeDeclaration typeDclr = loader.GenerateInitializeComponent(Path.GetFileNameWithoutExtension(codeFileName), true);
	
			if (typeDclr == null)
			{
				host.Dispose();
				throw new System.ApplicationException(DataDynamics.ActiveReports.Package.Globals.GetString("CouldNotGenerateInitializeComponent", "Couldn't generate Initialize Component" ));
			}
			// Appends this.ds = ((MyDataSet)(this.DataSource)); (for dsTypeName "MyDataSet") as
			// the last statement of InitializeComponent, so the field is set after every control
			// is built.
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

			// C bracing puts each '{' on its own line; GetText finds the body by the first '{'
			// after the method header, wherever that brace lands.
			opts.BracingStyle = "C";
			opts.ElseOnClosing = false;
			opts.IndentString = "    ";
			opts.BlankLinesBetweenMembers = false;

			CodeCompileUnit unit = new CodeCompileUnit();
			// The namespace only wraps the type for generation; apart from the field block,
			// nothing outside the extracted body is kept.
			CodeNamespace ns = new CodeNamespace("ARTemp");
			unit.Namespaces.Add(ns);
			ns.Types.Add(typeDclr);

			ICodeGenerator generator = new CSharpCodeProvider().CreateGenerator();

			if (generator ==null)
			{
				host.Dispose();
				return null;
			}

			// generate regular code not resource stuff
			MemoryStream initializeComponentMS = new MemoryStream();

			StreamWriter writer = new StreamWriter(initializeComponentMS, encoding );
			
			generator.GenerateCodeFromCompileUnit(unit, writer, opts);
			// Flush before rewinding, or the reader would see only the part the writer had already
			// pushed into the stream.
			writer.Flush();
			initializeComponentMS.Position = 0;
			StreamReader reader = new StreamReader(initializeComponentMS, encoding);
			string text = reader.ReadToEnd();
			reader.Close();

			if (text == null)
				throw new System.ApplicationException("Text returned null for intialize component 1");

			DesignerSerializationManager ser = loader.GetService(typeof(IDesignerSerializationManager)) as DesignerSerializationManager;
			if (ser != null)
				ser.Terminate(null);

			// This is where the resources are generated into a memory stream...
			resxMemoryStream = loader.GenerateResources();

			// Field declarations are the text between the end of the "class Name : Base {" header
			// and the whitespace before the InitializeComponent header. With the header ending at
			// 120 and the method match starting at 480, memberVariables is the 360 characters in
			// between.
			if (getMemberVariables )
			{
				Regex r = new Regex(@"(class)\s+(?<ClassName>\w+)\s*:\s*(?<BaseClass>\S+)\s*({)\s*");
				if (r!=null)
				{
					Match m = r.Match(text);
					if (m.Success)
					{
						r = new Regex(@"\s+(private|public)\s+(void InitializeComponent())");
						if (r!=null)
						{
							Match m1 = r.Match(text);
							if (m1.Success)
							{
								int startMemberVar = m.Index + m.Length;
								int endMemberVar = m1.Index;
								memberVariables = text.Substring(startMemberVar, endMemberVar-startMemberVar);
							}

						}
					}
				}
			}

			// Must run after the field slice above, because that slice needs the class header that
			// GetText cuts away.
			text = this.GetText(text);

			#region cleanup

			// Cleanup failures are swallowed so the text is still returned. The returned
			// resxMemoryStream is closed here too; MemoryStream.ToArray still works on a closed
			// stream, but Read and Seek do not.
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
		/// Rewrites an existing C# report file around the new designer text in replaceText; each
		/// step works on the output of the step before it.
		/// </summary>
		protected override string ReplaceText(string code, string replaceText)
		{
			StringBuilder sb = null;
			string oldText = string.Empty;
			string eventText = string.Empty;
			int index = -1;
			int initReportLen = 0;
            int initReportStartCurly = 0;
            int initReportEndCurly = 0;
			int baseClassIndex = 0;

           Regex regex = null;
           // Matches the first namespace holding a class that derives from ActiveReport or its
           // full name. index starts three characters before the base name, so the colon and
           // spaces fall inside the search: a base name at 60 starts the AR1 and AR2 search at 57.
           regex = new Regex(@"(namespace)\s+(?<NamespaceName>\S+).*{.*(public|private)\s+(class)\s+(?<ClassName>\S+)\s*(:)\s*(?<BaseClass>ActiveReport|DataDynamics.ActiveReports.ActiveReport)", RegexOptions.Singleline | RegexOptions.IgnoreCase | RegexOptions.ExplicitCapture | RegexOptions.IgnorePatternWhitespace);
            Match match = regex.Match(code);
            if( match.Success && match.Groups["BaseClass"].Success  )
            {
                index = match.Groups["BaseClass"].Index - 3;
            }
			sb = new StringBuilder(code);

			if (index != -1)
			{
				// AR1 is tried first, and AR2 only if AR1 is not found after index. The token
				// found is swapped for REPLACE_AR unless the character right after it is '3'.
				baseClassIndex = code.IndexOf(AR1, index);

				if (baseClassIndex == -1)
				{
					baseClassIndex = code.IndexOf(AR2, index);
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
			int xmlStartIndex=code.IndexOf("this.XmlLayout = \"");

			if (xmlStartIndex!=-1)
			{
				int xmlEndIndex = code.IndexOf(">\";", xmlStartIndex);

				if (xmlEndIndex!=-1)
				{
					// we add 3 because that is the length of the characters we need to remove
					xmlEndIndex +=3;
				
					code = code.Substring(0, xmlStartIndex) + code.Substring(xmlEndIndex,code.Length - xmlEndIndex);
				}
			}

            // The old InitializeReport text runs from its '{' to the first '}' after it,
            // inclusive: '{' at 40 and '}' at 90 give 51 characters. If no header or brace is
            // found, oldText stays empty, no events are found and nothing is replaced.
            initReportStartCurly = code.IndexOf(INITIALIZEREPORT_CSHARP1);
            if (initReportStartCurly == -1)
            {
                initReportStartCurly = code.IndexOf(INITIALIZEREPORT_CSHARP2);
            }
			if (initReportStartCurly != -1)
			{
				initReportStartCurly = code.IndexOf(openBrace, initReportStartCurly);
            }
			if( initReportStartCurly != -1)
			{
				initReportEndCurly = code.IndexOf(closeBrace, initReportStartCurly);
			}
			initReportLen = (initReportEndCurly - initReportStartCurly) + 1;

			if ( initReportStartCurly != -1 && 	initReportEndCurly != -1 && initReportEndCurly > initReportStartCurly )
			{
				// initReportLen should not include the \r\n 
				oldText = code.Substring(initReportStartCurly, initReportLen) ; 
			}
			// Need to save away any events that were put into the InitializeReport() function
			// and put them into the new REPLACE_TEXT_CSHARP since they migh be event handlers.
			eventText = this.FindEventsInOldCode(oldText);

			if (eventText != string.Empty)
			{
				// The event statements go in just before the last two characters of replaceText;
				// for a 50-character replaceText they start at index 48.
				replaceText = replaceText.Insert(replaceText.Length - 2, eventText );
			}


			if (oldText != null && oldText != string.Empty)
			{
					// String.Replace swaps every occurrence of oldText, not just the one located
					// above.
					code = code.Replace(oldText, replaceText);
			}

			// Here we rename all InitializeReport() calls to be InitializeComponent().  This is
			// because we know that the developer will not be calling this function directly
			// anymore
			code = code.Replace("InitializeReport", "InitializeComponent");

			// FETCHDATA_1 is replaced before FETCHDATA_2 is searched for, so the second search
			// sees the output of the first replacement.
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
		/// Rewrites the resource manager constructor statement, from its prefix through the next
		/// ';', so it names className. "new System.Resources.ResourceManager(typeof(OldRpt));" with
		/// className NewRpt becomes "new System.Resources.ResourceManager(typeof(NewRpt));". Code
		/// without the prefix, or with no ';' after it, comes back unchanged.
		/// </summary>
		protected override string ReplaceClassName(string code, string className)
		{
			string oldText=string.Empty;
			string newText=string.Empty;

			int index = 0;
			int semicolonIndex = 0;

            if(version == "8.0")
            {
                index = code.IndexOf(RESOURCE_CS_2005);
                if (index == -1)
                    return code;
            }
            else
            {
                index = code.IndexOf(RESOURCE_CS);
                if (index == -1)
                    return code;
            }

			semicolonIndex = code.IndexOf(";", index);
			if (semicolonIndex== -1)
				return code;
			if (index == -1 && semicolonIndex == -1)
				return code;

            if(version == "8.0" )
            {
				newText = RESOURCE_CS_2005 + className + "));";
				oldText = code.Substring(index, semicolonIndex - index + 1);
            }
            else
            {
                newText = RESOURCE_CS + className +"));";
                oldText = code.Substring(index, semicolonIndex - index + 1);
            }

			if (oldText != string.Empty && oldText != null)
			{
				code = code.Replace(oldText, newText);
			}
			return code;
		}

		/// <summary>
		/// Returns the name from the first "class Name : Base" declaration. It does so only when
		/// the version's resource constructor prefix appears in code, and returns empty otherwise.
		/// </summary>
		protected override string FindClassName(string code)
		{
            if(version == "8.0")
            {
                if (code.IndexOf(RESOURCE_CS_2005) == -1)
                    return string.Empty;
            }
            else
            {
                if (code.IndexOf(RESOURCE_CS) == -1)
                    return string.Empty;
            }

			Match m = Regex.Match(code,@"(class)\s+(?<ClassName>\w+)\s*:\s*(?<BaseClass>\w+)");
			if (m.Success && m.Groups["ClassName"].Success)
				return m.Groups["ClassName"].Value;

			return string.Empty;
		}

		/// <summary>
		/// Takes text from the first '{' after the InitializeComponent header through the index
		/// that FindEndOfInitializeComponent reports, inclusive. With '{' at 200 and the end at
		/// 900, the result is 701 characters; if either index is missing, it is empty.
		/// </summary>
		protected override string GetText(string text)
		{
			int intializeComponentStart = text.IndexOf(INITIALIZECOMPONENT_CSHARP) ;
			if (intializeComponentStart != -1)
				intializeComponentStart = text.IndexOf(openBrace, intializeComponentStart);

			int intializeComponentEnd = -1;
			if (intializeComponentStart != -1)
			{
				intializeComponentEnd = FindEndOfInitializeComponent(text, intializeComponentStart);
			}
			string code = string.Empty;
			if (intializeComponentStart != -1 && intializeComponentEnd != -1 && intializeComponentEnd > intializeComponentStart)
			{
				code = text.Substring(intializeComponentStart, intializeComponentEnd - intializeComponentStart +1);
			}
			
			return code;
		}

		/// <summary>
		/// Writes a new code file from the embedded C# template next to the layout file and returns
		/// its path, with the filled text in code. For "Reports\My Report.rpx" and namespace App,
		/// it writes "Reports\My_Report.cs" with class My_Report. FileMode.Create overwrites an
		/// existing file. Returns empty if the template resource is missing.
		/// </summary>
		protected override string GenDefaultCodeFile(Encoding encoding, string rpxFileName, string nameSpace, out string code)
		{
			code = string.Empty;
			string fileName = Path.GetFileNameWithoutExtension(rpxFileName);

            fileName = fileName.Replace(' ', '_');
			string dirName = Path.GetDirectoryName(rpxFileName);
			string outFile = string.Format("{0}\\{1}.cs", dirName, fileName);

			Stream stream = this.GetType().Module.Assembly.GetManifestResourceStream("DataDynamics.ActiveReports.Package.Resources.ActiveReport.cs");
			if(stream == null)
				return string.Empty;

			StreamReader reader = new StreamReader(stream, encoding);
			code = reader.ReadToEnd();
			reader.Close();
			stream.Close();
			
			code = code.Replace("[!output SAFE_NAMESPACE_NAME]", nameSpace);
			code = code.Replace("[!output SAFE_CLASS_NAME]", fileName);
			FileStream fs = new FileStream(outFile, FileMode.Create, FileAccess.Write, FileShare.None);
			BinaryWriter writer = new BinaryWriter(fs, encoding );

			// BinaryWriter.Write(char[]) writes the encoded characters with no length prefix, so
			// the file holds just the text.
			writer.Write(code.ToCharArray());
			writer.Close();
			fs.Close();

			return outFile;
		}

        // Once the += is found, look backwards for the preceding ';'; the event text
        // runs from there up to the next "}".
		protected override string FindEventsInOldCode(string oldCode)
		{
			string eventCode = string.Empty;

			// Find the first event
			int plusEqual = oldCode.IndexOf("+=");
			if (plusEqual == -1)
				return eventCode;

			int currPos = plusEqual;
            int start = -1;

			do
			{
				// This scans backwards from the += to the previous ';', which marks the end of the
				// statement before the first event. Hitting a '{' first means the event is the
				// body's first statement, and the text then starts after that brace. Running past
				// index 0 throws IndexOutOfRange.
				if (oldCode[--currPos] == ';' || oldCode[currPos] == '{')
				{
					start = currPos;
					break;
				}
			} while(start == -1);

			// end is the first '}' after the first +=, and the result leaves out both the start
			// character and that brace.
			int end = oldCode.IndexOf('}', plusEqual);
			if (end == -1) 
				return eventCode;

			// For "{ a = 1; this.X += h; this.Y += g; }", start is the ';' after a = 1 and end is
			// the final '}'. The result is " this.X += h; this.Y += g; ": every statement from the
			// first event up to the brace, whether it is an event or not.
			eventCode = oldCode.Substring(start+1, end - start-1);
			return eventCode;
		}

		#endregion
	}
}
