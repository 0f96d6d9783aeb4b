// The host's part for ARVsPackage, and no more: it creates the package, sites it with the services it asks for,
// lets it initialize, and runs its commands through the package's own QueryStatus/Exec; then it runs the converter
// without the IDE through ARReportConverter.Convert.
//   usage: DataDynamicsActiveReports.Example.exe [work folder] [--hold seconds]
using System;
using System.Collections;
using System.ComponentModel.Design;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataDynamics.ActiveReports.Converter;
using DataDynamics.ActiveReports.Design;
using DataDynamics.ActiveReports.Package;
using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.Shell.Interop;
using IOleCommandTarget = Microsoft.VisualStudio.OLE.Interop.IOleCommandTarget;

namespace DataDynamicsActiveReports.Example
{
    public static class Program
    {
        /// <summary>
        /// Exec always sends commands in this group; Status accepts any group.
        /// </summary>
        public static readonly Guid CmdSet = new Guid("{803fbc88-27d9-4621-b1f8-fb3789459691}");
        public const uint reportCmd = 0x537, codeCmd = 0x25, fieldsCmd = DesignerCommands.Fields, xmlSchemaCmd = 0x800;
        public const string InstallKey = @"SOFTWARE\Data Dynamics\ActiveReports for .Net 3.0";

        /// <summary>A fresh copy of the sample solution under dir.</summary>
        public static string CopySamples(string dir)
        {
            string from = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples", "ReportsSolution");
            // Deletes the target first so each run starts from an unchanged copy, since the
            // commands edit the files.
            if (Directory.Exists(dir)) Directory.Delete(dir, true);
            foreach (string file in Directory.GetFiles(from, "*", SearchOption.AllDirectories))
            {
                // Keeps each file's path relative to the samples folder, for example
                // "CsReports\rptSales.rpx".
                string to = Path.Combine(dir, file.Substring(from.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(to));
                File.Copy(file, to);
            }
            return dir;
        }

        /// <summary>The install folder the package and converter look up: here, where the engine's assemblies are.</summary>
        public static void RegisterInstallPath()
        {
            // Writes under HKEY_LOCAL_MACHINE, which needs write access there, and strips the
            // trailing separator from the path.
            using (var key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(InstallKey))
                key.SetValue("InstallPath", AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar));
        }

        /// <summary>Creates the package and sites it: SetSite runs its Initialize.</summary>
        public static ARVsPackage Start(HostServices services)
        {
            var package = new ARVsPackage();
            ((IVsPackage)package).SetSite(services);
            return package;
        }

        public static uint Status(ARVsPackage package, Guid group, uint id)
        {
            // One OLECMD is queried; QueryStatus fills in cmdf. The returned HRESULT is ignored.
            var cmds = new[] { new OLECMD { cmdID = id } };
            ((IOleCommandTarget)package).QueryStatus(ref group, 1, cmds, IntPtr.Zero);
            return cmds[0].cmdf;
        }

        public static int Exec(ARVsPackage package, uint id)
        {
            // Copied to a local because the call takes the group GUID by ref.
            Guid group = CmdSet;
            return ((IOleCommandTarget)package).Exec(ref group, id, 0, IntPtr.Zero, IntPtr.Zero);
        }

        /// <summary>A report designer the way the environment opens one: a host loaded from the layout.</summary>
        public static DesignerHost OpenDesigner(string rpx, System.IServiceProvider parent)
        {
            // The designer's container falls back to parent, so designer services reach
            // HostServices and whatever the package promoted.
            var services = new ServiceContainer(parent);
            var host = new DesignerHost(services);
            host.LoadDocument(new ConverterDesignerLoader(rpx));
            return host;
        }

        [STAThread]
        public static int Main(string[] args)
        {
            // Takes the first argument that neither starts with "--" nor starts with a digit, so
            // the --hold value is not mistaken for the folder. For example, "C:\w --hold 5" gives
            // work "C:\w" and hold 5.
            string work = Path.GetFullPath(args.FirstOrDefault(a => !a.StartsWith("--") && !char.IsDigit(a[0])) ?? Path.Combine(Path.GetTempPath(), "ar-example"));
            int hold = args.Contains("--hold") ? int.Parse(args[Array.IndexOf(args, "--hold") + 1]) : 0;
            // Two separate copies are made: "ide" is changed by the package's commands, and
            // "nonvs" by the direct converter call.
            string ide = CopySamples(Path.Combine(work, "ide")), nonVS = CopySamples(Path.Combine(work, "nonvs"));
            RegisterInstallPath();

            // The DTE model is built over the ide copy, so its projects are the sample projects
            // there.
            var services = new HostServices(ide);
            var package = Start(services);
            string name, id;
            ((IVsInstalledProduct)package).OfficialName(out name);
            ((IVsInstalledProduct)package).ProductID(out id);
            // Printing true shows that the package promoted itself as IPackageService into the
            // host's container.
            Console.WriteLine("package sited: {0} {1}; IPackageService offered to the host: {2}", name, id, services.GetService(typeof(IPackageService)) == package);

            var designer = OpenDesigner(Path.Combine(ide, "CsReports", "rptSales.rpx"), services);
            ((IPackageService)package).AddHost(designer);
            designer.Activate();
            Console.WriteLine("designer added: fieldsCmd status 0x{0:X}", Status(package, CmdSet, fieldsCmd));
            Exec(package, fieldsCmd);
            var reportDesigner = (ReportDesigner)designer.GetDesigner(designer.RootComponent);
            Console.WriteLine("fieldsCmd passed to the designer, which lists: {0}", string.Join(", ", reportDesigner.Items.Cast<object>()));

            Console.WriteLine("reportCmd status 0x{0:X}", Status(package, CmdSet, reportCmd));
            Exec(package, reportCmd);
            Console.WriteLine("Report Explorer shown: reportCmd 0x{0:X}, codeCmd 0x{1:X}", Status(package, CmdSet, reportCmd), Status(package, CmdSet, codeCmd));
            Exec(package, codeCmd);
            Console.WriteLine("codeCmd toggled it off: codeCmd 0x{0:X}", Status(package, CmdSet, codeCmd));
            Exec(package, codeCmd);
            Console.WriteLine("codeCmd toggled it on again: codeCmd 0x{0:X}", Status(package, CmdSet, codeCmd));

            Console.WriteLine("xmlSchemaCmd: converting {0}", ide);
            // With --hold, dialogs stay up for 1500 ms before their default button is clicked,
            // long enough to be seen.
            services.UI.DialogDelay = hold > 0 ? 1500 : 300;
            Exec(package, xmlSchemaCmd);
            // Lists every file in sorted order so the converter's output can be seen.
            foreach (string file in Directory.GetFiles(ide, "*", SearchOption.AllDirectories).OrderBy(f => f))
                Console.WriteLine("   {0}", file.Substring(ide.Length + 1));

            Console.WriteLine("Convert without the IDE: {0}", nonVS);
            var list = new ArrayList
            {
                new CSharpReport(Path.Combine(nonVS, "CsReports", "rptSales.rpx"), Path.Combine(nonVS, "CsReports", "rptSales.cs")),
                new VBReport(Path.Combine(nonVS, "VbReports", "rptClients.rpx"), Path.Combine(nonVS, "VbReports", "rptClients.vb")),
            };
            ARReportConverter.Convert(list);
            // A null Error means the report converted.
            foreach (Report r in list)
                Console.WriteLine("   {0}: {1}", r.RpxFileName.Substring(nonVS.Length + 1), r.Error ?? "converted");

            // Pumps messages every 50 ms for hold seconds so the windows stay responsive; when
            // hold is 0 the loop body never runs.
            for (var until = DateTime.Now.AddSeconds(hold); DateTime.Now < until; System.Threading.Thread.Sleep(50))
                Application.DoEvents();
            ((IVsPackage)package).Close();
            return 0;
        }
    }
}
