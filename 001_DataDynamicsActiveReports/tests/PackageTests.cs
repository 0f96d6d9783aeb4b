// Tests of 001 through the package's and the converter's own code, with the example's host doing the host's part.
// Needs MONO_IOMAP=all (the converter builds paths with '\') and a display (xvfb-run).
using System;
using System.Collections;
using System.ComponentModel.Design;
using System.IO;
using System.Linq;
using DataDynamics.ActiveReports.Converter;
using DataDynamics.ActiveReports.Design;
using DataDynamics.ActiveReports.Package;
using DataDynamicsActiveReports.Example;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.Win32;
using Xunit;
using P = DataDynamicsActiveReports.Example.Program;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// xUnit builds a new instance for every test, so each test gets its own copy of the samples in a
/// fresh temp folder, its own host and its own started package.
/// </summary>
public class PackageTests
{
    /// <summary>
    /// The "N" format gives 32 hex digits without dashes, so every instance's folder name is
    /// unique.
    /// </summary>
    private readonly string dir = P.CopySamples(Path.Combine(Path.GetTempPath(), "ar-tests", Guid.NewGuid().ToString("N")));
    private readonly HostServices host;
    private readonly ARVsPackage package;

    public PackageTests()
    {
        // Done for every test because the reference test deletes the install key from the
        // registry.
        P.RegisterInstallPath();
        host = new HostServices(dir);
        host.UI.DialogDelay = 30;
        package = P.Start(host);
    }

    private IPackageService Service { get { return (IPackageService)package; } }
    private string Cs(string name) { return Path.Combine(dir, "CsReports", name); }
    private string Vb(string name) { return Path.Combine(dir, "VbReports", name); }
    /// <summary>
    /// Carriage returns are stripped so expected text can use plain \n whatever line endings the
    /// code generators wrote.
    /// </summary>
    private string Text(string path) { return File.ReadAllText(path).Replace("\r", ""); }

    private System.Windows.Forms.TreeView Tree()
    {
        // Single throws unless exactly one tool window frame and one ReportExplorer exist, so it
        // can only be called after the explorer has been shown.
        return host.Shell.Frames.Single().Form.Controls[0].Controls.OfType<DataDynamics.ActiveReports.Design.ReportExplorer>().Single().Tree;
    }

    private DesignerHost AddDesigner()
    {
        // The designer opened on rptSales.rpx is registered with the package, which then routes
        // designer commands to it.
        var designer = P.OpenDesigner(Cs("rptSales.rpx"), host);
        Service.AddHost(designer);
        return designer;
    }

    [Fact]
    public void SitingInitializesAndOffersThePackageService()
    {
        string name;
        ((IVsInstalledProduct)package).OfficialName(out name);
        Assert.Same(package, host.GetService(typeof(IPackageService)));
        Assert.Equal("ActiveReports for .NET 3.0", name);
    }

    [Fact]
    public void ReportCmdShowsTheExplorerWithTheReport_CodeCmdToggles()
    {
        AddDesigner();
        P.Exec(package, P.reportCmd);
        var frame = host.Shell.Frames.Single();
        var tree = Tree();
        Assert.True(frame.Form.Visible);
        Assert.Equal("rptSales", tree.Nodes[0].Text);
        // The status values are OLECMDF flag sums: 1 supported only, 3 supported and enabled, 7
        // also latched.
        Assert.Equal(new uint[] { 1, 7 }, new[] { P.Status(package, P.CmdSet, P.reportCmd), P.Status(package, P.CmdSet, P.codeCmd) });
        P.Exec(package, P.codeCmd);
        Assert.False(frame.Form.Visible);
        Assert.Equal(3u, P.Status(package, P.CmdSet, P.codeCmd));
    }

    [Fact]
    public void DesignerCommandsGoToTheActiveDesigner_DisabledWithoutOne()
    {
        Assert.Equal(1u, P.Status(package, P.CmdSet, P.fieldsCmd));
        var designer = AddDesigner();
        Assert.Equal(3u, P.Status(package, P.CmdSet, P.fieldsCmd));
        // Exec returns 0 (S_OK) once a designer is there to take the command.
        Assert.Equal(0, P.Exec(package, P.fieldsCmd));
        var reportDesigner = (ReportDesigner)designer.GetDesigner(designer.RootComponent);
        // The fields command filled the designer's list with the fields of rptSales: Code, Name
        // and Price.
        Assert.Equal(new object[] { "Code", "Name", "Price" }, reportDesigner.Items.Cast<object>());
        Assert.Equal(7u, P.Status(package, P.CmdSet, P.fieldsCmd));
        foreach (uint cmd in new uint[] { DesignerCommands.Styles, DesignerCommands.Controls, DesignerCommands.Reports })
        {
            Assert.Equal(0, P.Exec(package, cmd));
            // Styles, Controls and Reports each switch the designer's current list to the id of
            // the command.
            Assert.Equal((int)cmd, reportDesigner.CurrentList);
        }
        Assert.Equal(0, P.Exec(package, DesignerCommands.SizeToGrid));
    }

    [Fact]
    public void DesignerServices()
    {
        var designer = AddDesigner();
        Service.AddReference(designer, "ActiveReports3", "ActiveReports3.dll");
        Service.OutputWindow(new ArrayList { "first", "second" });
        Service.ExecuteCommand("File.SaveAll");
        Service.ExecuteCommand("No.Such.Command");
        Service.BuildProject();
        // AddReference resolved the assembly file in the test's base directory.
        Assert.Contains(Path.Combine(AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/'), "ActiveReports3.dll"), host.Dte.HostSolution.Projects[0].References);
        // Output lines are each ended with \r\n.
        Assert.Equal("first\r\nsecond\r\n", host.Dte.Output.ToString());
        // Only File.SaveAll reached the host's command list; the unknown command left no entry,
        // and one build was counted.
        Assert.Equal(new[] { "8.0", "File.SaveAll", "1" }, new[] { Service.Version, host.Dte.Commands.Single(), host.Dte.HostSolution.BuildCount.ToString() });
        Assert.False(Service.IsWebProject(designer));
        P.Exec(package, P.reportCmd);
        Service.RemoveHost(designer);
        // Removing the host also empties the explorer tree shown by reportCmd.
        Assert.Empty(Tree().Nodes);
    }

    [Fact]
    public void ConverterInTheIde_RewritesEveryReportAndReportsTheBrokenLayout()
    {
        // xmlSchemaCmd carries the converter command id, so this converts every report of both
        // sample projects.
        P.Exec(package, P.xmlSchemaCmd);
        string cs = Text(Cs("rptSales.cs")), vb = Text(Vb("rptClients.vb"));
        Assert.Contains("public void InitializeComponent()\n\t\t{\n            System.ComponentModel.ComponentResourceManager resources", cs);
        Assert.Contains("this.txtPrice.OutputFormat = \"#,##0\";", cs);
        Assert.Contains("Private Sub InitializeComponent()", vb);
        Assert.Contains("Me.txtStart.OutputFormat = \"yyyy/MM/dd\"", vb);
        // In the IDE both the code file and the layout keep .old backups, images go to a .resx
        // beside the code, and the .rpx is removed.
        Assert.True(new[] { Cs("rptSales.cs.old"), Cs("rptSales.rpx.old"), Cs("rptSales.resx"), Vb("rptClients.resx") }.All(File.Exists));
        Assert.False(File.Exists(Cs("rptSales.rpx")));
        Assert.Contains("picLogo.Image", File.ReadAllText(Cs("rptSales.resx")));
        // The broken layout's error, built by ConverterDesignerLoader.Error with the control's
        // name, reaches the host's UI messages while the other reports still convert.
        Assert.Contains(host.UI.Messages, m => m.Contains("rptBroken.rpx (bcCode): 'Barcode' names no ARControl type"));
    }

    [Fact]
    public void ConvertWithoutTheIde_RewritesInPlace()
    {
        // A public field is inserted before #Region so the conversion has to keep it and cast
        // DataSource into it.
        File.WriteAllText(Vb("rptClients.vb"), File.ReadAllText(Vb("rptClients.vb")).Replace("#Region", "    Public ds As System.Data.DataTable = Nothing\r\n#Region"));
        var list = new ArrayList { new CSharpReport(Cs("rptSales.rpx"), Cs("rptSales.cs")), new VBReport(Vb("rptClients.rpx"), Vb("rptClients.vb")) };
        // Converting without the IDE leaves the .rpx in place and sets Report.Error only when a
        // report fails.
        ARReportConverter.Convert(list);
        Assert.Null(((Report)list[0]).Error);
        Assert.Contains("this.txtPrice.OutputFormat = \"#,##0\";", Text(Cs("rptSales.cs")));
        Assert.Contains("Me.ds = CType(Me.DataSource,System.Data.DataTable)", Text(Vb("rptClients.vb")));
        // The resource key is component name, a dot and property name, the same key
        // InitializeComponent passes to GetObject.
        Assert.Equal("picLogo.Image", (string)System.Xml.Linq.XDocument.Load(Cs("rptSales.resx")).Root.Element("data").Attribute("name"));
        Assert.True(new[] { Cs("rptSales.rpx"), Cs("rptSales.cs.old"), Cs("rptSales.resx") }.All(File.Exists));
    }

    [Fact]
    public void CSharpWithCodeBehind_BaseEventsAndDataSourceRewritten_FieldsKept()
    {
        // rptEvents: a copy whose InitializeReport holds only the event subscription
        var csProject = host.Dte.HostSolution.Projects.Single(p => p.IsCSharp);
        File.Copy(Cs("rptSales.rpx"), Cs("rptEvents.rpx"));
        // The lazy regex drops everything from this.LoadLayout up to this.FetchData with no
        // closing brace between, keeping only the event subscription, and the class is renamed.
        File.WriteAllText(Cs("rptEvents.cs"), System.Text.RegularExpressions.Regex.Replace(File.ReadAllText(Cs("rptSales.cs")), @"this\.LoadLayout[^}]*?(this\.FetchData)", "$1").Replace("rptSales", "rptEvents"));
        var events = new HostItem(csProject, Cs("rptEvents.rpx"), false);
        csProject.Items.Add(events);
        // The code file is a child of the layout item, which makes it the report's code-behind.
        events.Children.Add(new HostItem(csProject, Cs("rptEvents.cs"), false));
        P.Exec(package, P.xmlSchemaCmd);
        Assert.Contains("this.FetchData += new DataDynamics.ActiveReports.ActiveReport3.FetchEventHandler(this.rptEvents_FetchData);\n\t\t }", Text(Cs("rptEvents.cs")));
        string cs = Text(Cs("rptSales.cs"));
        Assert.Contains("public class rptSales : DataDynamics.ActiveReports.ActiveReport3", cs);
        Assert.Contains("this.ds = ((System.Data.DataTable)(this.DataSource));", cs);
        Assert.Contains("this.FetchData += new DataDynamics.ActiveReports.ActiveReport3.FetchEventHandler(this.rptSales_FetchData);\n\t\t }", cs);
        Assert.DoesNotContain("InitializeReport", cs);
        Assert.DoesNotContain("LoadLayout", cs);
        // The existing field is kept and not declared a second time.
        Assert.Single(cs.Split('\n'), l => l.Contains("ActiveReports.TextBox txtPrice"));
    }

    [Fact]
    public void WithoutCodeBehind_TheTemplateGetsFieldsAndInitializeComponent_CSharpAndVB()
    {
        var vbProject = host.Dte.HostSolution.Projects.Single(p => !p.IsCSharp);
        // A copy whose file name holds a space, added to the VB project as a new report.
        File.Copy(Vb("rptShops.rpx"), Vb("rpt Shops.rpx"));
        vbProject.Items.Add(new HostItem(vbProject, Vb("rpt Shops.rpx"), false));
        P.Exec(package, P.xmlSchemaCmd);
        string cs = Text(Cs("rptLabels.cs")), vb = Text(Vb("rptShops.vb"));
        Assert.Contains("namespace CsReports\n{", cs);
        Assert.Contains("public class rptLabels : ActiveReport3\n\t{\n\t\tprivate DataDynamics.ActiveReports.PageHeader PageHeader;", cs);
        Assert.Contains("this.ghArea.DataField = \"Area\";", cs);
        Assert.Contains("Namespace VbReports", vb);
        Assert.Contains("#Region \"ActiveReports Designer generated code\"\n        Private Detail As DataDynamics.ActiveReports.Detail", vb);
        // rptShops sets no image, so GenerateResources returns an empty stream and no .resx is
        // written.
        Assert.False(File.Exists(Vb("rptShops.resx")));
        Assert.StartsWith("Imports System\n", Text(Vb("rptShops.vb.old")));
        // The space became an underscore in both the class name and the code file's name.
        Assert.Contains("    Public Class rpt_Shops\n", Text(Vb("rpt_Shops.vb")));
    }

    [Fact]
    public void VBWithCodeBehind_InheritsRewrittenAndTheOldSubReplaced()
    {
        P.Exec(package, P.xmlSchemaCmd);
        string vb = Text(Vb("rptClients.vb"));
        // The base class of the code-behind is rewritten to the engine's report class.
        Assert.Contains("    Inherits DataDynamics.ActiveReports.ActiveReport3\n", vb);
        Assert.Contains("Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptClients))", vb);
        Assert.DoesNotContain("LoadLayout", vb);
        // The old sub keeps its place, now calling InitializeComponent.
        Assert.Contains("        InitializeComponent()\n    End Sub", vb);
    }

    [Fact]
    public void ConverterSwapsReferencesAndUpdatesWebConfig_NotWithoutAnInstallPath()
    {
        P.Exec(package, P.xmlSchemaCmd);
        string install = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/";
        // The engine references point into the install folder, which the test registered as its
        // own base directory; other references keep their order.
        Assert.Equal(new[] { "System", "System.Data", install + "ActiveReports3.dll", install + "ActiveReports.Viewer3.dll" }, host.Dte.HostSolution.Projects[0].References);
        Assert.Equal(new[] { "System", install + "ActiveReports3.dll", install + "ActiveReports.TextExport.dll" }, host.Dte.HostSolution.Projects[1].References);
        string config = File.ReadAllText(Cs("web.config"));
        // web.config gains an add element for each engine assembly.
        Assert.Contains("<add assembly=\"ActiveReports3,Version=0.0.0.0,Culture=neutral,PublicKeyToken=CC4967777C49A3FF\" />", config);
        Assert.Contains("<add assembly=\"ActiveReports.Viewer3,Version=0.0.0.0,", config);

        // Without the install key, a second host on a fresh copy converts without swapping
        // references, so the old ActiveReports reference stays.
        Registry.LocalMachine.DeleteSubKey(P.InstallKey);
        var other = new HostServices(P.CopySamples(dir + "-2"));
        other.UI.DialogDelay = 30;
        P.Exec(P.Start(other), P.xmlSchemaCmd);
        Assert.Contains("ActiveReports", other.Dte.HostSolution.Projects[0].References);
    }

    [Fact]
    public void AddWebReference_AddsAnAssembliesSectionOrRewritesTheEntry()
    {
        var designer = AddDesigner();
        // A minimal web.config with a compilation element but no assemblies section.
        File.WriteAllText(Cs("web.config"), "<configuration><system.web><compilation /></system.web></configuration>");
        Service.AddWebReference(designer, "DataDynamics.ActiveReports", "DataDynamics.ActiveReports.dll");
        Service.AddWebReference(designer, "System.Xml", "System.Xml.dll");
        var added = System.Xml.Linq.XDocument.Load(Cs("web.config")).Descendants("add").Select(e => (string)e.Attribute("assembly")).ToArray();
        // Both calls leave one entry each, in call order.
        Assert.Equal(new[] { "DataDynamics.ActiveReports,Version=0.0.0.0,Culture=neutral,PublicKeyToken=CC4967777C49A3FF",
            "System.Xml,Version=4.0.0.0,Culture=neutral,PublicKeyToken=CC4967777C49A3FF" }, added);
    }

    [Fact]
    public void CommandStatus_ExplorerVisibleDisablesReportCmd_OtherGroupsAndCommands()
    {
        Guid std97 = Microsoft.VisualStudio.VSIP.NativeMethods.guidVSStd97, other = Guid.NewGuid();
        // 0x710 is whatsThisCmd in the package's own group, which QueryStatus reports as not
        // supported.
        var cmds = new[] { new Microsoft.VisualStudio.OLE.Interop.OLECMD { cmdID = 0x710 } };
        Guid group = P.CmdSet;
        var target = (Microsoft.VisualStudio.OLE.Interop.IOleCommandTarget)package;
        Assert.Equal(Microsoft.VisualStudio.VSIP.NativeMethods.OLECMDERR_E_NOTSUPPORTED, target.QueryStatus(ref group, 1, cmds, IntPtr.Zero));
        // A group the package does not know gives OLECMDERR_E_UNKNOWNGROUP.
        Assert.Equal(Microsoft.VisualStudio.VSIP.NativeMethods.OLECMDERR_E_UNKNOWNGROUP, target.QueryStatus(ref other, 1, cmds, IntPtr.Zero));
        Assert.Equal(3u, P.Status(package, std97, (uint)Microsoft.VisualStudio.VSConstants.VSStd97CmdID.Copy));
        Assert.Equal(3u, P.Status(package, P.CmdSet, P.reportCmd));
        P.Exec(package, P.reportCmd);
        // Once the explorer is visible, reportCmd is supported but no longer enabled.
        Assert.Equal(1u, P.Status(package, P.CmdSet, P.reportCmd));
    }
}
