using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Resources;
using System.Text.RegularExpressions;
using System.Xml;

namespace DataDynamics.ActiveReports.Converter
{
	/// <summary>
	/// Reads an .rpx layout into the report engine's components inside a designer host, and writes them back
	/// out as code (fields and InitializeComponent) and resources (.resx).
	/// <para>The layout is XML:
	/// &lt;Report Name="rptSales" PrintWidth="6.5"&gt;
	///   &lt;Section Type="PageHeader" Name="PageHeader" Height="0.4"&gt;
	///     &lt;Control Type="Label" Name="lblTitle" Left="0" Top="0" Width="3" Height="0.2" Text="Sales"/&gt; …
	///   &lt;/Section&gt; …
	/// &lt;/Report&gt;
	/// Type names a section or control class of the engine; every other attribute sets the property of that name,
	/// converted from its invariant text (Font as "Arial, 10pt", an Image as base64 that goes to the resources).</para>
	/// </summary>
	public class ConverterDesignerLoader : DesignerLoader, IServiceProvider
	{
		private readonly string rpxFileName;
		private readonly ArrayList errors = new ArrayList();
		// Components in load order, each with the properties the layout set on it, in the layout's order.
		private readonly ArrayList components = new ArrayList();
		private readonly Hashtable assignments = new Hashtable();
		private IDesignerLoaderHost host;
		private DesignerSerializationManager manager;

		public ConverterDesignerLoader(string rpxFileName)
		{
			this.rpxFileName = rpxFileName;
		}

		/// <summary>Messages for whatever in the layout could not be read, each with file and line.</summary>
		public ArrayList Errors
		{
			get { return errors; }
		}

		public object GetService(Type serviceType)
		{
			if (serviceType == typeof(IDesignerSerializationManager))
				return manager;
			return host == null ? null : host.GetService(serviceType);
		}

		#region Loading

		public override void BeginLoad(IDesignerLoaderHost host)
		{
			this.host = host;
			this.manager = new DesignerSerializationManager(host);
			this.manager.Start();
			string rootName = Path.GetFileNameWithoutExtension(rpxFileName).Replace(' ', '_');
			ActiveReport3 report = null;
			try
			{
				XmlDocument document = new XmlDocument();
				document.XmlResolver = null;
				document.Load(rpxFileName);
				XmlElement root = document.DocumentElement;
				if (root.Name != "Report")
					throw new XmlException(string.Format("The layout's root element is <{0}>, not <Report>.", root.Name));
				if (root.HasAttribute("Name"))
					rootName = root.GetAttribute("Name");
				report = (ActiveReport3)host.CreateComponent(typeof(ActiveReport3), rootName);
				// The layout lists every section the report has, so the ones the report starts with are dropped.
				report.Sections.Clear();
				Remember(report);
				SetProperties(report, root, "Name");
				foreach (XmlElement sectionElement in root.SelectNodes("Section"))
				{
					Section section = Create(sectionElement, typeof(Section)) as Section;
					if (section == null)
						continue;
					report.Sections.Add(section);
					foreach (XmlElement controlElement in sectionElement.SelectNodes("Control"))
					{
						ARControl control = Create(controlElement, typeof(ARControl)) as ARControl;
						if (control != null)
							section.Controls.Add(control);
					}
				}
			}
			catch (XmlException ex)
			{
				errors.Add(string.Format("{0}({1},{2}): {3}", rpxFileName, ex.LineNumber, ex.LinePosition, ex.Message));
			}
			catch (IOException ex)
			{
				errors.Add(string.Format("{0}: {1}", rpxFileName, ex.Message));
			}
			host.EndLoad(rootName, errors.Count == 0, errors);
		}

		private void Remember(IComponent component)
		{
			components.Add(component);
			assignments[component] = new ArrayList();
		}

		/// <summary>Creates the section or control an element names, sited under its Name, with its properties set.</summary>
		private IComponent Create(XmlElement element, Type baseType)
		{
			string typeName = element.GetAttribute("Type");
			string name = element.GetAttribute("Name");
			Type type = typeof(ActiveReport3).Assembly.GetType("DataDynamics.ActiveReports." + typeName);
			if (type == null || !baseType.IsAssignableFrom(type) || type.IsAbstract)
			{
				Error(element, string.Format("'{0}' names no {1} type.", typeName, baseType.Name));
				return null;
			}
			if (!Regex.IsMatch(name, @"^[A-Za-z_]\w*$") || host.Container.Components[name] != null)
			{
				Error(element, string.Format("'{0}' is not a valid, unique name.", name));
				return null;
			}
			IComponent component = host.CreateComponent(type, name);
			Remember(component);
			SetProperties(component, element, "Type");
			return component;
		}

		private void SetProperties(IComponent component, XmlElement element, string skip)
		{
			PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(component);
			foreach (XmlAttribute attribute in element.Attributes)
			{
				if (attribute.Name == skip)
					continue;
				PropertyDescriptor property = properties[attribute.Name];
				if (property == null || property.IsReadOnly)
				{
					Error(element, string.Format("{0} has no property '{1}'.", component.GetType().Name, attribute.Name));
					continue;
				}
				try
				{
					object value = typeof(Image).IsAssignableFrom(property.PropertyType)
						? Image.FromStream(new MemoryStream(Convert.FromBase64String(attribute.Value)))
						: property.Converter.ConvertFromInvariantString(attribute.Value);
					property.SetValue(component, value);
					((ArrayList)assignments[component]).Add(new DictionaryEntry(property, value));
				}
				catch (Exception ex)
				{
					Error(element, string.Format("{0}.{1} = '{2}': {3}", Name(component), attribute.Name, attribute.Value, ex.Message));
				}
			}
		}

		private void Error(XmlNode node, string message)
		{
			StringStack path = new StringStack();
			for (XmlNode n = node; n is XmlElement; n = n.ParentNode)
				path.Push(((XmlElement)n).GetAttribute("Name"));
			errors.Add(string.Format("{0} ({1}): {2}", rpxFileName, path.GetNonNull(), message));
		}

		public override void Dispose()
		{
			if (manager != null)
				manager.Terminate(null);
			components.Clear();
			assignments.Clear();
			host = null;
		}

		#endregion

		#region Code and resources

		private static string Name(IComponent component)
		{
			return component.Site == null ? string.Empty : component.Site.Name;
		}

		private static bool IsResource(object value)
		{
			return value is Image;
		}

		/// <summary>
		/// The report as a class named className: a field for each section and control, then InitializeComponent
		/// creating them, adding them to the report and setting what the layout set. Names that are keywords
		/// of the target language (C# when csharp, else VB) are made valid identifiers.
		/// </summary>
		public CodeTypeDeclaration GenerateInitializeComponent(string className, bool csharp)
		{
			if (host == null || host.RootComponent == null)
				return null;
			CodeDomProvider provider = csharp ? (CodeDomProvider)new Microsoft.CSharp.CSharpCodeProvider() : new Microsoft.VisualBasic.VBCodeProvider();
			CodeTypeDeclaration type = new CodeTypeDeclaration(className);
			type.BaseTypes.Add(typeof(ActiveReport3));
			CodeMemberMethod method = new CodeMemberMethod();
			method.Name = "InitializeComponent";
			method.Attributes = MemberAttributes.Private;
			CodeThisReferenceExpression me = new CodeThisReferenceExpression();
			ActiveReport3 report = (ActiveReport3)host.RootComponent;
			Hashtable fields = new Hashtable();
			fields[report] = me;

			bool resources = false;
			foreach (IComponent component in components)
				foreach (DictionaryEntry entry in (ArrayList)assignments[component])
					resources |= IsResource(entry.Value);
			CodeVariableReferenceExpression resourceManager = new CodeVariableReferenceExpression("resources");
			if (resources)
				method.Statements.Add(new CodeVariableDeclarationStatement(typeof(ComponentResourceManager), "resources",
					new CodeObjectCreateExpression(typeof(ComponentResourceManager), new CodeTypeOfExpression(className))));

			foreach (IComponent component in components)
			{
				if (component == report)
					continue;
				string field = provider.CreateValidIdentifier(Name(component));
				CodeMemberField member = new CodeMemberField(component.GetType(), field);
				member.Attributes = MemberAttributes.Private;
				type.Members.Add(member);
				fields[component] = new CodeFieldReferenceExpression(me, field);
				method.Statements.Add(new CodeAssignStatement((CodeExpression)fields[component], new CodeObjectCreateExpression(component.GetType())));
			}

			method.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(me, "Sections"), "Clear"));
			foreach (Section section in report.Sections)
			{
				method.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression(me, "Sections"), "Add", (CodeExpression)fields[section]));
				if (section.Controls.Count == 0)
					continue;
				CodeArrayCreateExpression controls = new CodeArrayCreateExpression(typeof(ARControl));
				foreach (ARControl control in section.Controls)
					controls.Initializers.Add((CodeExpression)fields[control]);
				method.Statements.Add(new CodeMethodInvokeExpression(new CodePropertyReferenceExpression((CodeExpression)fields[section], "Controls"), "AddRange", controls));
			}

			foreach (IComponent component in components)
			{
				method.Statements.Add(new CodeCommentStatement(string.Empty));
				method.Statements.Add(new CodeCommentStatement(Name(component)));
				method.Statements.Add(new CodeCommentStatement(string.Empty));
				CodeExpression target = (CodeExpression)fields[component];
				foreach (DictionaryEntry entry in (ArrayList)assignments[component])
				{
					PropertyDescriptor property = (PropertyDescriptor)entry.Key;
					CodeExpression value = IsResource(entry.Value)
						? new CodeCastExpression(property.PropertyType, new CodeMethodInvokeExpression(resourceManager, "GetObject", new CodePrimitiveExpression(Name(component) + "." + property.Name)))
						: ValueExpression(entry.Value);
					method.Statements.Add(new CodeAssignStatement(new CodePropertyReferenceExpression(target, property.Name), value));
				}
			}
			type.Members.Add(method);
			return type;
		}

		private static CodeExpression ValueExpression(object value)
		{
			if (value == null || value is string || value.GetType().IsPrimitive || value is decimal)
				return new CodePrimitiveExpression(value);
			if (value is Enum)
				return new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(value.GetType()), value.ToString());
			if (value is Font)
			{
				Font font = (Font)value;
				return new CodeObjectCreateExpression(typeof(Font), new CodePrimitiveExpression(font.OriginalFontName ?? font.Name), new CodePrimitiveExpression(font.Size),
					ValueExpression(font.Style), ValueExpression(font.Unit), new CodePrimitiveExpression(font.GdiCharSet));
			}
			if (value is Color)
				return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(Color)), "FromArgb", new CodePrimitiveExpression(((Color)value).ToArgb()));
			// Anything else is rebuilt from its invariant text by its type's converter.
			TypeConverter converter = TypeDescriptor.GetConverter(value);
			return new CodeCastExpression(value.GetType(), new CodeMethodInvokeExpression(
				new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(TypeDescriptor)), "GetConverter", new CodeTypeOfExpression(value.GetType())),
				"ConvertFromInvariantString", new CodePrimitiveExpression(converter.ConvertToInvariantString(value))));
		}

		/// <summary>The layout's resources (images), keyed as InitializeComponent reads them, as .resx text.</summary>
		public MemoryStream GenerateResources()
		{
			MemoryStream stream = new MemoryStream();
			ArrayList resources = new ArrayList();
			foreach (IComponent component in components)
				foreach (DictionaryEntry entry in (ArrayList)assignments[component])
					if (IsResource(entry.Value))
						resources.Add(new DictionaryEntry(Name(component) + "." + ((PropertyDescriptor)entry.Key).Name, entry.Value));
			// A layout without resources gives an empty stream, and so no .resx file.
			if (resources.Count > 0)
			{
				ResXResourceWriter writer = new ResXResourceWriter(stream);
				foreach (DictionaryEntry resource in resources)
					writer.AddResource((string)resource.Key, resource.Value);
				writer.Generate();
				writer.Close();
			}
			return stream;
		}

		#endregion
	}
}
