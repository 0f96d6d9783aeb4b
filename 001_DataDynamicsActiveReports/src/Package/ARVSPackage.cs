/*
 * Registers a Visual Studio package that tracks the active report designer, forwards report
 * commands to it, and shows a tool window that mirrors the current report. Designer hosts register
 * through AddHost. AddHost hooks their Activated, Deactivated and LoadComplete events and records
 * each host with its root component in a hashtable. Those handlers, together with the Report and
 * ActiveComponent setters, keep the report, activeComponent and reportDesigner fields in step with
 * the tool window. QueryStatus and Exec dispatch on the command group GUID: they pass designer
 * commands to the designer's IOleCommandTarget and show or toggle the tool window. The other
 * service methods use the DTE automation object to add project and web.config assembly references,
 * build the solution and write to the Output window.
 */
#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing.Design;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Text;
using System.Xml;

using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.VSIP.Helper;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.VSIP;
using Microsoft.Win32;

using EnvDTE;
using VSLangProj;

using System.Windows.Forms.Design;
using System.Windows.Forms;

using DataDynamics.ActiveReports.Design;
using DataDynamics.ActiveReports.Package;
using DataDynamics.ActiveReports.Converter;

using IOleCommandTarget=DataDynamics.ActiveReports.Design.IOleCommandTarget;
using DTEConstants=DataDynamics.ActiveReports.Design.DTEConstants;

#endregion

namespace DataDynamics.ActiveReports.Package
{
    #region ARVsPackage Class

    /// <summary>
    /// The attributes register the package, its tool window, its menu resource and an auto-load
    /// context with the shell. Besides acting as a package, the class offers itself as
    /// IPackageService so that designers can call back into it.
    /// </summary>
    [InstalledProductRegistration(UseInterface=true), Guid("ab7e4251-50c0-42b6-989b-3a12808de2a1")]
    [DefaultRegistryRoot("Software\\Microsoft\\VisualStudio\\7.1Exp")]
    [ProvideToolWindow("Report Explorer", typeof(ReportExplorer))]
    [ProvideMenuResource(1000, 1)]
    [RegisterLoadKeyAttribute("Standard", "3.0", "Activereports for .NET 3.0", "Data Dynamics, Ltd.", 101)]
    [RegisterAutoLoad("F1536EF8-92EC-443C-9ED7-FDADF150DA82")]
    public class ARVsPackage : Microsoft.VisualStudio.VSIP.Helper.Package, IVsInstalledProduct, IPackageService
    {
        /// <summary>
        /// Passed as VSFPROPID_BitmapResource when CreateTool sets up the tool window frame.
        /// </summary>
        private const int bitmapResourceID = 300;
        /// <summary>
        /// QueryStatus returns this HRESULT when the shell passes a null command array.
        /// </summary>
        private const int E_POINTER = unchecked((int)0x80004003);
        /// <summary>
        /// Returned for command IDs this package does not handle, which lets the shell try other
        /// command targets.
        /// </summary>
        private const int OLECMDERR_E_NOTSUPPORTED = unchecked((int)0x80040100);
        /// <summary>
        /// Returned from QueryStatus and Exec for any command group GUID this package does not
        /// recognize.
        /// </summary>
        private const int OLECMDERR_E_UNKNOWNGROUP = unchecked((int)0x80040104);

        #region member variables

        /// <summary>
        /// Set through the out parameter of CreateToolWindow in CreateTool. It stays null until the
        /// tool window is first created, and ShowToolWindow, QueryStatus and Exec test it for that
        /// reason.
        /// </summary>
        private IVsWindowFrame windowFrame = null;
        /// <summary>
        /// Created in CreateTool. Until then it is null, and every method that pushes a report into
        /// it checks for null first.
        /// </summary>
        private ReportExplorer reportExplorer = null;
        /// <summary>
        /// The component most recently made current. CreateTool reads it to seed a newly created
        /// explorer, and RefreshExplorer uses its Site to find the designer host again.
        /// </summary>
        private IComponent activeComponent = null;
        /// <summary>
        /// The cached root report. The Report setter compares against it so that assigning the same
        /// instance twice does nothing.
        /// </summary>
        private ActiveReport3 report = null;
        /// <summary>
        /// Resolved through IDesignerHost.GetDesigner. While it is null, QueryStatus leaves
        /// designer commands disabled and Exec does nothing for them.
        /// </summary>
        private ReportDesigner reportDesigner = null;

        #region event handlers

        #endregion

        #endregion

        /// <summary>
        /// Maps each registered IDesignerHost to the root component it had at registration.
        /// RemoveHost falls back on the stored value when the host no longer exposes an
        /// ActiveReport3 root. host_Deactivated walks the keys to find out whether any report view
        /// is still visible.
        /// </summary>
        private Hashtable designerHost = new Hashtable();

        #region constructors

        /// <summary>
        /// ManagedWrapper.Initialize here is paired with ManagedWrapper.Terminate in the finalizer.
        /// </summary>
        public ARVsPackage()
        {
            Trace.WriteLine(string.Format("Entering constructor for: {0}", this.ToString()));
            ManagedWrapper.Initialize();
        }

        /// <summary>
        /// Any exception from Terminate is swallowed, so none can escape from the finalizer thread.
        /// </summary>
        ~ARVsPackage()
        {
            try
            {
                ManagedWrapper.Terminate();
            }
            catch
            {
            }
        }

        #endregion

        #region Tool Window Management

        /// <summary>
        /// Creates the tool window lazily on first use and then shows it. Failed HRESULTs become
        /// exceptions. The null check after CreateTool turns a success code that left no frame into
        /// an exception as well.
        /// </summary>
        private void ShowToolWindow()
        {
            int hr = 0;
            if (windowFrame == null)
            {
                hr = this.CreateTool(ref GuidList.guidToolWindowPersistance);
                NativeMethods.ThrowOnFailure(hr);
                if (windowFrame == null)
                {
                    throw new Exception("Failed to create tool");
                }
            }
            hr = windowFrame.Show();
            NativeMethods.ThrowOnFailure(hr);
        }

        #endregion

        #region overridden methods

        /// <summary>
        /// AddService is called with promote set to true, so IPackageService is also offered
        /// through the parent service container and not just this package's own container.
        /// </summary>
        protected override void Initialize()
        {
            Trace.WriteLine(string.Format("Entering Initialize() of: {0}", this.ToString()));
            base.Initialize();
            ((IServiceContainer)this).AddService(typeof(IPackageService), this, true);
        }

        /// <summary>
        /// Only traces; the package keeps no defaults to reset.
        /// </summary>
        protected override void ResetDefaults(uint flags)
        {
            Trace.WriteLine(string.Format("Entering ResetDefaults() of: {0}", this.ToString()));
        }

        /// <summary>
        /// Handles only the Report Explorer persistence slot; any other GUID returns
        /// OLECMDERR_E_NOTSUPPORTED. The explorer control is created first and passed to
        /// CreateToolWindow as the pane. It then receives the frame and the current
        /// activeComponent, so it shows whatever report was active before the window existed. Last,
        /// the frame's bitmap resource and index are set. Any failing step returns its HRESULT at
        /// once, and the properties after it are left unset.
        /// </summary>
        protected override int CreateTool(ref Guid guidPersistenceSlot)
        {
            Trace.WriteLine(string.Format("Entering CreateTool() of: {0}", this.ToString()));
            if (guidPersistenceSlot == GuidList.guidToolWindowPersistance)
            {
                reportExplorer = new ReportExplorer();
                int[] defaultPosition = new int[1];
                Guid riid = Guid.Empty;
                IVsUIShell uiShell = this.GetService(typeof(SVsUIShell)) as IVsUIShell;
                // Create the toolwindow
                int hr = uiShell.CreateToolWindow((uint)__VSCREATETOOLWIN.CTW_fInitNew,
                    0, reportExplorer, ref riid, ref guidPersistenceSlot, ref riid, null,
                    Globals.GetString("ReportExplorerCaption", "Report Explorer"), defaultPosition, out windowFrame);
                // The out frame is only used after this check, so a failed creation never gets the
                // explorer wiring below.
                if (NativeMethods.Failed(hr))
                {
                    return hr;
                }
                reportExplorer.Frame = windowFrame;
                reportExplorer.Report = activeComponent;
                hr = windowFrame.SetProperty((int)__VSFPROPID.VSFPROPID_BitmapResource,
                    bitmapResourceID);
                if (NativeMethods.Failed(hr))
                {
                    return hr;
                }
                hr = windowFrame.SetProperty((int)__VSFPROPID.VSFPROPID_BitmapIndex,
                    3);
                if (NativeMethods.Failed(hr))
                {
                    return hr;
                }
            }
            else
            {
                return OLECMDERR_E_NOTSUPPORTED;
            }
            return 0;
        }

        /// <summary>
        /// Disposing only drops the reference to the frame. A later ShowToolWindow would then go
        /// through CreateTool again.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            Trace.WriteLine(string.Format("Entering Dispose() of: {0}", this.ToString()));
            if (disposing && windowFrame != null)
            {
                windowFrame = null;
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Returning true lets the shell close the package without asking anything.
        /// </summary>
        protected override bool QueryClose()
        {
            Trace.WriteLine(string.Format("Entering QueryClose() of: {0}", this.ToString()));
            return true;
        }

        #endregion

        #region OLE Commands

        /// <summary>
        /// Only prgCmds[0] is read and written, whatever the cmds count. The flags start as
        /// SUPPORTED without ENABLED. A designer command therefore reports as present but greyed
        /// when no designer is current: the result is S_OK with cmdf equal to SUPPORTED alone.
        /// </summary>
        protected override int QueryStatus(ref Guid guidCmdGroup, uint cmds,
            OLECMD[] prgCmds, IntPtr pCmdText)
        {
            Trace.WriteLine(string.Format("Entering QueryStatus() of: {0}", this.ToString()));
            if (prgCmds == null)
            {
                return E_POINTER;
            }
            prgCmds[0].cmdf = (uint)(OLECMDF.OLECMDF_SUPPORTED);
            int hr = VSConstants.S_OK;
            if (guidCmdGroup == GuidList.guidARVsPackageCmdSet)
            {
                switch (prgCmds[0].cmdID)
                {
                    case (uint)ARVsPackageCmdSet.variablesCmd:
                    case (uint)ARVsPackageCmdSet.parametersCmd:
                    case (uint)ARVsPackageCmdSet.fieldsCmd:
                    case (uint)ARVsPackageCmdSet.fontsCmd:
                    case (uint)ARVsPackageCmdSet.colorsCmd:
                    case (uint)ARVsPackageCmdSet.imagesCmd:
                    case (uint)ARVsPackageCmdSet.stylesCmd:
                    case (uint)ARVsPackageCmdSet.controlsCmd:
                    case (uint)ARVsPackageCmdSet.reportsCmd:
                    {
                        // The flags and ID are copied into the designer's own tagOLECMD, which
                        // uses int fields, and copied back afterwards. If reportDesigner does not
                        // implement IOleCommandTarget, hr stays S_OK and the default flags stand.
                        if (this.reportDesigner != null)
                        {
                            tagOLECMD cmd = new tagOLECMD();
                            cmd.cmdf = (int)prgCmds[0].cmdf;
                            cmd.cmdID = (int)prgCmds[0].cmdID;

                            IOleCommandTarget cmds0 = reportDesigner as IOleCommandTarget;
                            if (cmds0 != null)
                            {
                                hr = cmds0.QueryStatus(ref guidCmdGroup, (int)cmds, cmd,
                                    pCmdText);
                            }
                            prgCmds[0].cmdf = (uint)cmd.cmdf;
                            prgCmds[0].cmdID = (uint)cmd.cmdID;
                        }
                    }
                    return hr;
                    // The size commands take the same pass-through path as the explorer commands
                    // above.
                    case (uint)ARVsPackageCmdSet.sizeToGridCmd:
                    case (uint)ARVsPackageCmdSet.sizeToHeightCmd:
                    case (uint)ARVsPackageCmdSet.sizeToWidthCmd:
                    {
                        if (this.reportDesigner != null)
                        {
                            tagOLECMD cmd = new tagOLECMD();
                            cmd.cmdf = (int)prgCmds[0].cmdf;
                            cmd.cmdID = (int)prgCmds[0].cmdID;

                            IOleCommandTarget cmds0 = reportDesigner as IOleCommandTarget;
                            if (cmds0 != null)
                            {
                                hr = cmds0.QueryStatus(ref guidCmdGroup, (int)cmds, cmd, pCmdText);
                            }

                            prgCmds[0].cmdf = (uint)cmd.cmdf;
                            prgCmds[0].cmdID = (uint)cmd.cmdID;
                        }
                    }
                    return hr;
                    // The report command is enabled only while the tool window is missing or
                    // hidden. While the window is visible it stays supported but disabled, because
                    // Exec would only show it again.
                    case (uint)ARVsPackageCmdSet.reportCmd:
                    {
                        if (windowFrame != null && windowFrame.IsVisible() == VSConstants.S_OK)
                        {
                            prgCmds[0].cmdf = (uint)(OLECMDF.OLECMDF_SUPPORTED);
                        }
                        else
                        {
                            prgCmds[0].cmdf = (uint)(OLECMDF.OLECMDF_ENABLED | OLECMDF.OLECMDF_SUPPORTED);
                        }
                    }
                    return hr;
                    // The code command is a toggle. It is enabled in both states, since Exec
                    // either hides or shows the window, and it is LATCHED (shown checked) while
                    // the window is visible.
                    case ((uint)ARVsPackageCmdSet.codeCmd):
                    {
                        if (windowFrame != null && windowFrame.IsVisible() == VSConstants.S_OK)
                        {
                            prgCmds[0].cmdf = (uint)(OLECMDF.OLECMDF_SUPPORTED | OLECMDF.OLECMDF_ENABLED | OLECMDF.OLECMDF_LATCHED);
                        }
                        else
                        {
                            prgCmds[0].cmdf = (uint)(OLECMDF.OLECMDF_ENABLED | OLECMDF.OLECMDF_SUPPORTED);
                        }
                    }
                    return hr;
                    // These four IDs share the default path. They fall out of the switch and are
                    // reported as not supported, just like unknown IDs.
                    case ((uint)ARVsPackageCmdSet.whatsThisCmd):
                    case ((uint)ARVsPackageCmdSet.codeModuleCmd):
                    case ((uint)ARVsPackageCmdSet.printArrowsCmd):
                    case ((uint)ARVsPackageCmdSet.sizeToDesignCmd):
                    {
                        break;
                    }
                    default:
                    {
                        break;
                    }
                }
                return OLECMDERR_E_NOTSUPPORTED;
            }
            else if (guidCmdGroup == NativeMethods.guidVSStd97)
            {
                // Copy is the only standard command this package reports, as supported and
                // enabled; every other VSStd97 ID is not supported.
                switch (prgCmds[0].cmdID)
                {
                    case (uint)VSConstants.VSStd97CmdID.Copy:
                        prgCmds[0].cmdf = (uint)(OLECMDF.OLECMDF_SUPPORTED | OLECMDF.OLECMDF_ENABLED);
                        break;
                    default:
                        return OLECMDERR_E_NOTSUPPORTED;
                }
            }
            else
            {
                // Commands from any other group are left for other targets to handle.
                return OLECMDERR_E_UNKNOWNGROUP;
            }
            return hr;
        }

        /// <summary>
        /// Mirrors QueryStatus's dispatch on the group GUID. Unknown groups and the standard
        /// VSStd97 and VSStd2K groups are declined. Designer commands return the designer's
        /// HRESULT, and every other handled command returns S_OK.
        /// </summary>
        protected override int Exec(ref Guid guidCmdGroup, uint cmdID, uint nCmdexecopt,
            IntPtr pvaIn, IntPtr pvaOut)
        {
            Trace.WriteLine(string.Format("Entering Exec() of: {0}", this.ToString()));
            int hr = 0;
            if (guidCmdGroup == GuidList.guidARVsPackageCmdSet)
            {
                switch (cmdID)
                {
                    case (uint)ARVsPackageCmdSet.variablesCmd:
                    case (uint)ARVsPackageCmdSet.parametersCmd:
                    case (uint)ARVsPackageCmdSet.fieldsCmd:
                    case (uint)ARVsPackageCmdSet.fontsCmd:
                    case (uint)ARVsPackageCmdSet.colorsCmd:
                    case (uint)ARVsPackageCmdSet.imagesCmd:
                    case (uint)ARVsPackageCmdSet.stylesCmd:
                    case (uint)ARVsPackageCmdSet.controlsCmd:
                    case (uint)ARVsPackageCmdSet.reportsCmd:
                    case (uint)ARVsPackageCmdSet.sizeToGridCmd:
                    case (uint)ARVsPackageCmdSet.sizeToHeightCmd:
                    case (uint)ARVsPackageCmdSet.sizeToWidthCmd:
                    {
                        if (this.reportDesigner != null)
                        {
                            // The designer's Exec takes an object array. A null pvaIn becomes {
                            // null }, a single VARIANT value such as the integer 5 becomes { 5 },
                            // and a VARIANT that already holds an array is passed as it is.
                            object[] o = null;
                            object input = null;
                            if (pvaIn != IntPtr.Zero)
                            {
                                input = Marshal.GetObjectForNativeVariant(pvaIn);
                            }
                            if (!(input is object[]))
                            {
                                o = new object[] { input };
                            }
                            else
                            {
                                o = input as object[];
                            }
                            IOleCommandTarget cmds0 = reportDesigner as IOleCommandTarget;
                            if (cmds0 != null)
                            {
                                // If no designer is current, or it is not an IOleCommandTarget, hr
                                // stays 0 and the command reports success without doing anything.
                                hr = cmds0.Exec(ref guidCmdGroup, (int)cmdID,
                                    (int)nCmdexecopt, o, pvaOut);
                            }
                        }
                    }
                    break;
                    case ((uint)ARVsPackageCmdSet.codeCmd):
                    {
                        // Toggles the tool window: hides it when visible, otherwise creates it if
                        // needed and shows it.
                        if (windowFrame != null && windowFrame.IsVisible() == VSConstants.S_OK)
                        {
                            windowFrame.Hide();
                        }
                        else
                        {
                            ShowToolWindow();
                        }
                    }
                    break;
                    case ((uint)ARVsPackageCmdSet.reportCmd):
                    {
                        // Unlike codeCmd, this never hides the window; it only creates it if
                        // needed and shows it.
                        ShowToolWindow();
                    }
                    break;
                    case ((uint)ARVsPackageCmdSet.xmlSchemaCmd):
                    {
                        // The converter needs both the DTE object and IUIService. If either
                        // service is missing, the case breaks out and still returns S_OK.
                        EnvDTE.DTE application = this.GetService(typeof(DTE)) as DTE;
                            if (application == null) break;

                        IUIService uiService = this.GetService(typeof(IUIService)) as IUIService;
                            if (uiService == null) break;

                        ARReportConverter converter = new ARReportConverter(application, uiService);
                            if (converter == null) break;

                        // Dispose is called right after the conversion finishes.
                        converter.RunConverter();
                        converter.Dispose();
                    }
                    break;
                    default:
                    {
                        return OLECMDERR_E_NOTSUPPORTED;
                    }
                }
            }
            else if (guidCmdGroup == NativeMethods.guidVSStd97)
            {
                // Standard commands are declined so that the shell routes them to other command
                // targets.
                return OLECMDERR_E_NOTSUPPORTED;
            }
            else if (guidCmdGroup == NativeMethods.VSStd2K)
            {
                return OLECMDERR_E_NOTSUPPORTED;
            }
            else
            {
                return OLECMDERR_E_UNKNOWNGROUP;
            }
            return hr;
        }

        #endregion

        #region IVsInstalledProduct

        /// <summary>
        /// The IVsInstalledProduct members give the shell the splash bitmap ID, the about-box icon
        /// ID and the product text strings for its installed-products list. Each one sets its out
        /// value and returns S_OK.
        /// </summary>
        public int IdBmpSplash(out uint pIdBmp)
        {
            pIdBmp = 402;
            return VSConstants.S_OK;
        }

        public int ProductDetails(out string pbstrProductDetails)
        {
            pbstrProductDetails = Globals.GetString("ProductDetails",
                "The first report writer for Microsoft .NET");
            return VSConstants.S_OK;
        }

        public int IdIcoLogoForAboutbox(out uint pIdIco)
        {
            pIdIco = 400;
            return VSConstants.S_OK;
        }

        public int ProductID(out string pbstrPID)
        {
            pbstrPID = Globals.GetString("ProductID", "3.0");
            return VSConstants.S_OK;
        }

        public int OfficialName(out string pbstrName)
        {
            pbstrName = Globals.GetString("OfficialName", "ActiveReports for .NET 3.0");
            return VSConstants.S_OK;
        }

        #endregion

        #region IPackageService

        /// <summary>
        /// Null until CreateTool has run. Callers such as RemoveHost and the host event handlers
        /// check for that.
        /// </summary>
        internal ReportExplorer ReportExplorer
        {
            get { return this.reportExplorer; }
        }

        /// <summary>
        /// Write-only. A non-null value must have a Site, because its designer host is looked up
        /// through it; the designer is then fetched from that host. Setting null clears only
        /// activeComponent, and reportDesigner keeps its previous value.
        /// </summary>
        internal IComponent ActiveComponent
        {
            set
            {
                this.activeComponent = value;
                if (this.activeComponent != null)
                {
                    IDesignerHost host = this.activeComponent.Site.GetService(
                        typeof(IDesignerHost)) as IDesignerHost;
                    if (host != null)
                    {
                        this.reportDesigner = host.GetDesigner(
                            this.activeComponent) as ReportDesigner;
                    }
                }
            }
        }
        #region IPackageService Members

        /// <summary>
        /// Null hosts and hosts already in the table are ignored, so the event handlers are never
        /// attached twice. The host's root component is stored as it is now. Report is then
        /// switched to that root: it becomes the current report, or null if the root is not an
        /// ActiveReport3.
        /// </summary>
        void IPackageService.AddHost(IDesignerHost host)
        {
            if (host == null)
            {
                return;
            }

            if (designerHost.Contains(host))
            {
                return;
            }

            host.Activated +=new EventHandler(host_Activated);
            host.Deactivated += new EventHandler(host_Deactivated);
            host.LoadComplete += new EventHandler(host_LoadComplete);

            designerHost.Add(host, host.RootComponent);

            Report = host.RootComponent as ActiveReport3;

            return;
        }

        /// <summary>
        /// Reverses AddHost. Detaching with new delegate instances works because delegate equality
        /// compares target and method. The report is taken from the host's current root or, failing
        /// that, from the value stored at registration. The explorer and the active component are
        /// cleared only when the explorer is showing that same report.
        /// </summary>
        void IPackageService.RemoveHost(IDesignerHost host)
        {
            if (host == null)
            {
                return;
            }

            if (!designerHost.Contains(host))
            {
                return;
            }

            host.Activated -= new EventHandler(host_Activated);
            host.Deactivated -= new EventHandler(host_Deactivated);
            host.LoadComplete -= new EventHandler(host_LoadComplete);

            ActiveReport3 report = host.RootComponent as ActiveReport3;
            if (report == null)
            {
                report = designerHost[host] as ActiveReport3;
            }
            designerHost.Remove(host);

            if (ReportExplorer == null)
            {
                return;
            }

            if (ReportExplorer.Report != report)
            {
                return;
            }

            this.ReportExplorer.Report = null;
            this.ActiveComponent = null;

            return;
        }

        /// <summary>
        /// Asks the shell to query command status again, which calls QueryStatus once more. Passing
        /// 1 requests an immediate update instead of one at idle time.
        /// </summary>
        void IPackageService.UpdateCommandUI(bool immediateUpdate)
        {
            IVsUIShell shell = this.GetService(typeof(IVsUIShell)) as IVsUIShell;
            if (shell != null)
            {
                shell.UpdateCommandUI(immediateUpdate ? 1 : 0);
            }
        }

        /// <summary>
        /// Adds the type's assembly to the project that owns the host's document. It then adds each
        /// assembly that this assembly references, unless the project already has a reference with
        /// the same simple name. A GAC assembly is first added by full name, and its file path is
        /// used if that fails. Any failure when adding the main assembly is swallowed.
        /// </summary>
        void IPackageService.AddReference(IDesignerHost host, Type type)
        {
            Assembly assembly = type.Assembly;
            if (assembly == null)
            {
                return;
            }

            ProjectItem item = host.GetService(typeof(ProjectItem)) as ProjectItem;
            if (item == null)
            {
                return;
            }

            if (item.ContainingProject == null)
            {
                return;
            }

            VSProject project = item.ContainingProject.Object as VSProject;
            if (project == null)
            {
                return;
            }

            AssemblyName[] refAssemblies = assembly.GetReferencedAssemblies();

            try
            {
                if (assembly.GlobalAssemblyCache)
                {
                    try
                    {
                        project.References.Add(assembly.FullName);
                    }
                    catch
                    {
                        project.References.Add(assembly.Location);
                    }
                }
                else
                {
                    project.References.Add(assembly.Location);
                }
            }
            catch
            {
            }

            #region Add Referenced Assemblies

            // Missing names are collected first and added afterwards, so project.References is not
            // changed while it is being enumerated. For example, a dependency named System.Xml is
            // skipped when the project already lists System.Xml.
            ArrayList newAssemblies = new ArrayList();

            bool exists = false;

            foreach (AssemblyName refAssembly in refAssemblies)
            {
                exists = false;

                foreach (Reference r in project.References)
                {

                    if (refAssembly.Name.CompareTo(r.Name) == 0)
                    {
                        exists = true;
                        break;
                    }
                }

                if (!exists)
                {
                    newAssemblies.Add(refAssembly);
                }
            }

            foreach (AssemblyName newAssemblyName in newAssemblies)
            {
                try
                {
                    // An assembly that cannot be loaded is skipped. For the others, a failed add
                    // by full name falls back on the file path, and an exception from that
                    // fallback propagates to the caller.
                    assembly = Assembly.Load(newAssemblyName);
                }
                catch
                {
                    continue;
                }

                try
                {
                    project.References.Add(assembly.FullName);
                }
                catch
                {
                    project.References.Add(assembly.Location);
                }
            }
            #endregion
        }

        /// <summary>
        /// Works on the first active solution project, not necessarily the host's own project.
        /// Nothing happens if that project already has a reference named name. Otherwise the
        /// registry install folder is prefixed when the key exists: an InstallPath of D:\Lib with
        /// Foo.dll adds D:\Lib\Foo.dll. If the key exists but InstallPath is empty, nothing is
        /// added. If the key is missing, assemblyName is added exactly as given.
        /// </summary>
        void IPackageService.AddReference(IDesignerHost host, string name, string assemblyName)
        {
            DTE dte = host.GetService(typeof(DTE)) as DTE;
            if (dte == null)
            {
                return;
            }

            Array activeProjects = dte.ActiveSolutionProjects as Array;
            if (activeProjects == null)
            {
                return;
            }

            Project activeProject = activeProjects.GetValue(0) as Project;
            if (activeProject == null)
            {
                return;
            }

            VSProject project = activeProject.Object as VSProject;
            bool isFrameworkAssemblyAdded = false;

            #region Adding the references
            if (project != null)
            {
                References references = project.References;
                foreach (Reference reference in references)
                {
                    if (reference.Name.CompareTo(name) == 0)
                    {
                        isFrameworkAssemblyAdded = true;
                        break;
                    }
                }
                if (!isFrameworkAssemblyAdded)
                {
                    RegistryKey arKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Data Dynamics\ActiveReports for .Net 3.0");
                    if (arKey != null)
                    {
                        string installPath = arKey.GetValue("InstallPath") as string;

                        if (installPath != null && installPath.Length > 0)
                        {
                            project.References.Add(installPath + Path.DirectorySeparatorChar + assemblyName);
                        }
                    }
                    else
                    {
                        project.References.Add(assemblyName);
                    }
                }
            }
            #endregion
        }

        /// <summary>
        /// Makes sure the first active project has a web.config file. It then makes sure
        /// system.web/compilation/assemblies holds an add element whose assembly attribute names
        /// name with the resolved version, and saves the file only when it changed.
        /// </summary>
        void IPackageService.AddWebReference(IDesignerHost host, string name, string assemblyName)
        {
            DTE dte = host.GetService(typeof(DTE)) as DTE;
            if (dte == null)
            {
                return;
            }

            Array activeProjects = dte.ActiveSolutionProjects as Array;
            if (activeProjects == null)
            {
                return;
            }

            Project activeProject = activeProjects.GetValue(0) as Project;
            if (activeProject == null)
            {
                return;
            }

            ProjectItem webConfigFile = DTEHelper.GetProjectItem(activeProject.ProjectItems, "web.config");

            if (webConfigFile == null)
            {
                #region Create web.config
                // Builds the web.config from the IDE's cached item template, choosing the path
                // from the project language and the current UI culture LCID. For C# with LCID 1033
                // the path is InstallDir followed by
                // ItemTemplatesCache\Web\CSharp\1033\WebConfig.zip\WebConfig.vstemplate.
                // InstallDir is concatenated directly, so it must end with a separator. If the
                // registry key is missing, no file is created.
                RegistryKey vsKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\VisualStudio\8.0");
                if (vsKey != null)
                {
                    string vsDir = vsKey.GetValue("InstallDir") as string;
                    string filename = string.Empty;

                    switch (activeProject.CodeModel.Language)
                    {
                        #region CSharpFileCodeModel
                        case EnvDTE.CodeModelLanguageConstants.vsCMLanguageCSharp:
                        {
                            filename = vsDir + @"ItemTemplatesCache\Web\CSharp\"
                                + CultureInfo.CurrentUICulture.LCID +
                                @"\WebConfig.zip\WebConfig.vstemplate";
                        }
                        break;
                        #endregion
                        #region VBFileCodeModel
                        case EnvDTE.CodeModelLanguageConstants.vsCMLanguageVB:
                        {
                            filename = vsDir + @"ItemTemplatesCache\Web\VisualBasic\"
                                + CultureInfo.CurrentUICulture.LCID +
                            @"\WebConfig.zip\WebConfig.vstemplate";
                        }
                        break;
                        #endregion
                        #region default
                        default:
                        {
                            // Only C# and Visual Basic projects are handled; for any other
                            // language the whole method fails.
                            throw new ApplicationException("Language currently not supported.");
                        }
                        #endregion
                    }

                    webConfigFile = activeProject.ProjectItems.AddFromTemplate(
                                        filename, "web.config");
                }

            }
            #endregion

            string fileName = string.Empty;
            string version = string.Empty;

            if (webConfigFile != null)
            {
                // The version comes from the assembly loaded by partial name. If that assembly
                // cannot be found, the version of this package's own assembly is used instead.
                fileName = webConfigFile.get_FileNames(0);

                Assembly assembly = Assembly.LoadWithPartialName(name);
                if (assembly != null)
                {
                    version = assembly.GetName().Version.ToString();
                }
                else
                {
                    version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
                }
            }

            // Both values stay empty only when no web.config was found or created, so this branch
            // means the file is unavailable.
            if (fileName == string.Empty && version == string.Empty)
            {
                throw new ApplicationException("Couldn't find or create the web.config file.");
            }

            bool isDirty = false;
            XmlDocument document = new XmlDocument();
            // With the resolver cleared, loading does not resolve DTDs or other external
            // resources.
            document.XmlResolver = null;
            document.Load(fileName);

            #region Check for a namespace
            // Determine if there is a namespace uri
            System.Xml.XmlNamespaceManager namespaceManager = null;
            bool usesNamespaces = false;
            // XPath 1.0 names without a prefix match only elements in no namespace. So when the
            // root element declares a default namespace, that namespace is bound to the prefix bs
            // and the prefixed queries below are used.
            string namespaceURI = document.DocumentElement.NamespaceURI;
            if (namespaceURI != string.Empty)
            {
                usesNamespaces = true;
                namespaceManager = new XmlNamespaceManager(document.NameTable);
                namespaceManager.AddNamespace("bs", namespaceURI);
            }
            #endregion

            // find the section to replace
            XmlNode node = null;
            if (usesNamespaces)
            {
                node = document.SelectSingleNode(
                    "//bs:system.web/bs:compilation/bs:assemblies", namespaceManager);
            }
            else
            {
                node = document.SelectSingleNode(
                    "//system.web/compilation/assemblies", namespaceManager);
            }

            if (node != null)
            {
                #region node != null

                bool exists = false;
                XmlNodeList assemblies = node.ChildNodes;

                foreach (XmlNode assembly in assemblies)
                {
                    if (assembly is XmlComment)
                    {
                        continue;
                    }

                    // A match needs the assembly attribute to start with name followed by a comma.
                    // With name Foo, the value Foo,Version=1.0 matches but Foo.Bar,Version=1.0
                    // does not. The first match is rewritten to the full canonical string when it
                    // differs, and any later entries are left alone.
                    XmlNode aName = assembly.Attributes.GetNamedItem("assembly", "");
                    if (aName != null && aName.Value.StartsWith(string.Format("{0}," , name)))
                    {
                        exists = true;

                        string fullName = string.Format(
                            "{0},Version={1},Culture=neutral,PublicKeyToken=CC4967777C49A3FF",
                            name, version);
                        if (aName.Value != fullName)
                        {
                            aName.Value = fullName;
                            isDirty = true;
                        }
                        break;
                    }
                }

                if (!exists)
                {
                    isDirty = true;

                    // The new add element is created in the document element's namespace so that
                    // it matches its siblings; its assembly attribute is created in no namespace.
                    XmlElement refTag = document.CreateElement(string.Empty, "add", namespaceURI);
                    node.AppendChild(refTag);

                    XmlAttribute arAssy = document.CreateAttribute(string.Empty, "assembly", string.Empty);
                    arAssy.Value = string.Format("{0},Version={1},Culture=neutral,PublicKeyToken=CC4967777C49A3FF", name, version);
                    refTag.Attributes.Append(arAssy);
                }

                #endregion
            }
            else
            {
                // If there is no assemblies section, one is created under compilation with the
                // single add element. If compilation is also missing, the document is left
                // unchanged and is not saved.
                if (usesNamespaces)
                {
                    node = document.SelectSingleNode(
                        "//bs:system.web/bs:compilation", namespaceManager);
                }
                else
                {
                    node = document.SelectSingleNode(
                        "//system.web/compilation", namespaceManager);
                }

                if (node != null)
                {
                    #region Add new assembly tag

                    XmlElement assyTag = document.CreateElement(string.Empty, "assemblies", namespaceURI);
                    node.AppendChild(assyTag);

                    isDirty = true;

                    XmlElement refTag = document.CreateElement(string.Empty, "add", namespaceURI);
                    assyTag.AppendChild(refTag);
                    XmlAttribute arAssy = document.CreateAttribute(string.Empty, "assembly", string.Empty);
                    arAssy.Value = string.Format("{0},Version={1},Culture=neutral,PublicKeyToken=CC4967777C49A3FF", name, version);
                    refTag.Attributes.Append(arAssy);

                    #endregion
                }
            }

            // The file is written only when an entry was added or rewritten, so a web.config that
            // is already up to date is never touched.
            if (isDirty)
            {
                document.Save(fileName);
            }
        }

        /// <summary>
        /// Saves every open document, then activates the active configuration and builds the
        /// solution. Build(true) waits for the build to finish. Nothing happens if a build is
        /// already running or the DTE object is unavailable.
        /// </summary>
        void IPackageService.BuildProject()
        {
            DTE dte = this.GetService(typeof(DTE)) as DTE;
            if (dte == null)
            {
                return;
            }

            // save all the files
            dte.Documents.SaveAll();

            SolutionBuild solutionBuilder = dte.Solution.SolutionBuild;
            if (solutionBuilder == null || solutionBuilder.BuildState == vsBuildState.vsBuildStateInProgress)
            {
                return;
            }

            solutionBuilder.ActiveConfiguration.Activate();
            solutionBuilder.Build(true);
        }

        bool IPackageService.IsWebProject(System.ComponentModel.Design.IDesignerHost host)
        {
            // Delegates to ProjectHelper.IsWebProject, passing the host unchanged.
            return ProjectHelper.IsWebProject(host);
        }

        /// <summary>
        /// Returns the DTE version string, or an empty string when the DTE service is unavailable.
        /// </summary>
        string IPackageService.Version
        {
            get
            {
                DTE dte = this.GetService(typeof(DTE)) as DTE;
                if (dte == null)
                {
                    return string.Empty;
                }
                return dte.Version;
            }
        }

        /// <summary>
        /// Joins the messages into a single string with CRLF after each one, so { "a", "b" } is
        /// written as a\r\nb\r\n. The string goes to whichever Output window pane is currently
        /// active. If the window or pane is missing, nothing is written, and any exception,
        /// including one from a non-string item, is swallowed.
        /// </summary>
        void IPackageService.OutputWindow(ArrayList errors)
        {
            try
            {
                DTE dte = this.GetService(typeof(DTE)) as DTE;
                if (dte == null)
                {
                    return;
                }

                OutputWindowPane paneOut = null;

                Window windowOut = dte.Windows.Item(EnvDTE.Constants.vsWindowKindOutput);
                if (windowOut != null)
                {
                    OutputWindow output = windowOut.Object as OutputWindow;
                    if (output != null)
                    {
                        paneOut = output.ActivePane;
                        if (paneOut != null)
                        {
                            StringBuilder sb = new StringBuilder();
                            foreach (string error in errors)
                            {
                                sb.Append(error + "\r\n");
                            }
                            paneOut.OutputString(sb.ToString());
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Runs the named IDE command with an empty argument string. If the command fails or DTE is
        /// unavailable, the call has no effect.
        /// </summary>
        void IPackageService.ExecuteCommand(string command)
        {
            try
            {
                DTE dte = this.GetService(typeof(DTE)) as DTE;
                if (dte == null)
                {
                    return;
                }
                dte.ExecuteCommand(command, string.Empty);
            }
            catch
            {

            }
        }

        /// <summary>
        /// Re-reads the root component from the active component's host and resets activeComponent,
        /// report and reportDesigner from it. Unlike the Report setter, it always pushes the report
        /// to the explorer, even when the root has not changed. It does nothing until a component
        /// is active and sited and the explorer exists.
        /// </summary>
        void IPackageService.RefreshExplorer()
        {
            if (this.activeComponent == null)
            {
                return;
            }
            if (this.activeComponent.Site == null)
            {
                return;
            }
            if (this.reportExplorer == null)
            {
                return;
            }

            IDesignerHost host = this.activeComponent.Site.GetService(
                typeof(IDesignerHost)) as IDesignerHost;
            if (host == null)
            {
                return;
            }

            this.activeComponent = this.report = host.RootComponent as ActiveReport3;
            this.reportExplorer.Report = this.report;
            this.reportDesigner = host.GetDesigner(this.activeComponent) as ReportDesigner;
        }

        /// <summary>
        /// The setter does nothing when given the instance already held. Otherwise it sets both
        /// report and activeComponent, updates the explorer if it exists, and resolves the designer
        /// through the report's Site. Setting null clears both fields but keeps reportDesigner.
        /// </summary>
        public ActiveReport3 Report
        {
            get
            {
                return this.report;
            }
            set
            {
                if (this.report != value)
                {
                    this.activeComponent = this.report = value;
                    if (this.reportExplorer != null)
                    {
                        this.reportExplorer.Report = this.report;
                    }

                    if (this.activeComponent != null)
                    {
                        IDesignerHost host = this.activeComponent.Site.GetService(
                            typeof(IDesignerHost)) as IDesignerHost;
                        if (host != null)
                        {
                            this.reportDesigner = host.GetDesigner(
                                this.activeComponent) as ReportDesigner;
                        }
                    }
                }
            }
        }

        #endregion

        #endregion

        /// <summary>
        /// Makes the activated host's root the active component, which also resolves its designer.
        /// If the explorer exists, the root is pushed to it. The report field itself is not changed
        /// here.
        /// </summary>
        private void host_Activated(object sender, EventArgs e)
        {
            IDesignerHost host = sender as IDesignerHost;
            if (host == null)
            {
                return;
            }

            IComponent rootComponent = host.RootComponent;
            if (rootComponent == null)
            {
                return;
            }

            ActiveComponent = rootComponent;
            if (this.ReportExplorer == null)
            {
                return;
            }

            this.ReportExplorer.Report = rootComponent as ActiveReport3;
        }

        /// <summary>
        /// If the deactivated host's report is the one in the explorer, the explorer is cleared at
        /// once. If the explorer shows a different report, it is cleared only when no registered
        /// host's WindowsForms designer view is still visible. A report whose view is still on
        /// screen therefore keeps its explorer contents.
        /// </summary>
        private void host_Deactivated(object sender, EventArgs e)
        {
            IDesignerHost host = sender as IDesignerHost;
            if (host == null)
            {
                return;
            }

            IComponent rootComponent = host.RootComponent;
            if (rootComponent == null)
            {
                return;
            }

            if (this.ReportExplorer == null)
            {
                return;
            }

            ActiveReport3 report = rootComponent as ActiveReport3;
            if (this.ReportExplorer.Report != report)
            {
                bool isUserControlVisible = false;
                foreach (IDesignerHost otherHost in designerHost.Keys)
                {
                    IRootDesigner rootDesigner = otherHost.GetDesigner(
                            otherHost.RootComponent) as IRootDesigner;
                    if (rootDesigner != null)
                    {
                        Control viewControl = rootDesigner.GetView(ViewTechnology.WindowsForms)
                                                as Control;
                        if (viewControl != null)
                        {
                            if (viewControl.Visible)
                            {
                                isUserControlVisible = true;
                                break;
                            }
                        }
                    }
                }

                if (!isUserControlVisible)
                {
                    this.ReportExplorer.Report = null;
                    this.ActiveComponent = null;
                }
            }
            else
            {
                this.ReportExplorer.Report = null;
                this.ActiveComponent = null;
            }

        }

        /// <summary>
        /// Does the same as host_Activated. A host that finishes loading after it was activated
        /// therefore still has its final root component picked up.
        /// </summary>
        private void host_LoadComplete(object sender, EventArgs e)
        {
            IDesignerHost host = sender as IDesignerHost;
            if (host == null)
            {
                return;
            }

            IComponent rootComponent = host.RootComponent;
            if (rootComponent == null)
            {
                return;
            }

            ActiveComponent = rootComponent;
            if (this.ReportExplorer == null)
            {
                return;
            }

            this.ReportExplorer.Report = rootComponent as ActiveReport3;
        }
    }

    #endregion
}
