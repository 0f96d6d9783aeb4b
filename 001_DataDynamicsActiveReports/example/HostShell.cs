// The host's shell: the services the package asks its site for (IVsUIShell, DTE, IUIService), a tool window frame
// that hosts the pane's control in a real Form, and a UI service that shows dialogs and messages.
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Microsoft.VisualStudio.Shell.Interop;
using IOleServiceProvider = Microsoft.VisualStudio.OLE.Interop.IServiceProvider;

namespace DataDynamicsActiveReports.Example
{
    /// <summary>The package's site: services by type; what the package promotes is added here too.</summary>
    public class HostServices : ServiceContainer, IOleServiceProvider
    {
        public readonly HostUIShell Shell;
        public readonly HostUIService UI;
        public readonly HostDte Dte;

        public HostServices(string solutionDir)
        {
            // The shell gets this container as its site, and CreateToolWindow falls back to it
            // when no provider is passed.
            Shell = new HostUIShell(this);
            UI = new HostUIService();
            Dte = new HostDte(solutionDir);
            // Registered under both type keys, so either lookup returns the same IVsUIShell proxy.
            hostServices[typeof(SVsUIShell)] = hostServices[typeof(IVsUIShell)] = Shell.Com;
            hostServices[typeof(EnvDTE.DTE)] = Dte.Com;
            hostServices[typeof(IUIService)] = UI;
        }

        // The host's own services are COM objects, which the container's type check would turn away.
        private readonly Dictionary<Type, object> hostServices = new Dictionary<Type, object>();
        /// <summary>
        /// The host's map is checked first, so a service the package adds under one of these types
        /// is never returned. Every other type falls through to the container, which holds what the
        /// package promotes.
        /// </summary>
        public override object GetService(Type serviceType)
        {
            object service;
            return hostServices.TryGetValue(serviceType, out service) ? service : base.GetService(serviceType);
        }

        // A native caller asks by GUID; this host answers managed callers only.
        int IOleServiceProvider.QueryService(ref Guid guidService, ref Guid riid, out IntPtr ppvObject)
        {
            // Every GUID is answered the same way: a null pointer and E_NOINTERFACE.
            ppvObject = IntPtr.Zero;
            return Microsoft.VisualStudio.VSConstants.E_NOINTERFACE;
        }
    }

    /// <summary>
    /// Keeps the frames in creation order and counts UpdateCommandUI calls, so the caller can check
    /// what the package asked for.
    /// </summary>
    public class HostUIShell
    {
        private readonly IOleServiceProvider site;
        public int UpdateCount;
        public readonly List<HostFrame> Frames = new List<HostFrame>();
        public HostUIShell(IOleServiceProvider site) { this.site = site; Com = ComObject.As<IVsUIShell>(this); }
        public IVsUIShell Com { get; private set; }

        public int CreateToolWindow(uint grfCTW, uint dwToolWindowId, object punkTool, ref Guid rclsidTool, ref Guid rguidPersistenceSlot,
            ref Guid rguidAutoActivate, IOleServiceProvider psp, string pszCaption, int[] pfDefaultPosition, out IVsWindowFrame ppWindowFrame)
        {
            // punkTool must be an IVsWindowPane, otherwise the cast throws. The persistence,
            // position and flag arguments are ignored, and the result is always 0 (S_OK).
            var frame = new HostFrame((IVsWindowPane)punkTool, pszCaption, psp ?? site);
            Frames.Add(frame);
            ppWindowFrame = frame.Com;
            return 0;
        }

        public int UpdateCommandUI(int fImmediateUpdate) { UpdateCount++; return 0; }
    }

    /// <summary>A tool window: a Form whose client area the pane's window is put into when first shown.</summary>
    public class HostFrame
    {
        private readonly IVsWindowPane pane;
        private readonly IOleServiceProvider site;
        /// <summary>
        /// Stores any property id. GetProperty returns E_FAIL for an id that was never set.
        /// </summary>
        public readonly Dictionary<int, object> Properties = new Dictionary<int, object>();
        public Form Form;
        public string Caption;

        public HostFrame(IVsWindowPane pane, string caption, IOleServiceProvider site)
        {
            this.pane = pane; this.site = site; Caption = caption;
            Com = ComObject.As<IVsWindowFrame>(this);
        }

        public IVsWindowFrame Com { get; private set; }

        public int Show()
        {
            // Only the first Show builds the Form, sites the pane and creates its window; later
            // calls just show the same Form again.
            if (Form == null)
            {
                Form = new Form { Text = Caption, ClientSize = new Size(320, 420), StartPosition = FormStartPosition.Manual, Location = new Point(20, 20) };
                // A user close only hides the Form, so the pane's window survives and the next
                // Show reuses it. Other close reasons, such as Dispose, proceed normally.
                Form.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Form.Hide(); } };
                pane.SetSite(site);
                IntPtr hwnd;
                // Reading Form.Handle creates the window, and the pane then fills the 320x420
                // client area from the origin.
                pane.CreatePaneWindow(Form.Handle, 0, 0, Form.ClientSize.Width, Form.ClientSize.Height, out hwnd);
            }
            Form.Show();
            // Processes pending messages so the form paints right away, even when the caller is
            // not running a message loop.
            Application.DoEvents();
            return 0;
        }

        public int Hide() { if (Form != null) Form.Hide(); return 0; }
        /// <summary>
        /// Returns 0 (S_OK) when visible and 1 (S_FALSE) otherwise, including before the first
        /// Show.
        /// </summary>
        public int IsVisible() { return Form != null && Form.Visible ? 0 : 1; }
        public int SetProperty(int propid, object var) { Properties[propid] = var; return 0; }
        public int GetProperty(int propid, out object pvar) { return Properties.TryGetValue(propid, out pvar) ? 0 : Microsoft.VisualStudio.VSConstants.E_FAIL; }
        /// <summary>
        /// ClosePane is called even if the frame was never shown. Form becomes null, so a later
        /// Show builds a new Form and sites the pane again.
        /// </summary>
        public int CloseFrame(uint grfSaveOptions) { pane.ClosePane(); if (Form != null) Form.Dispose(); Form = null; return 0; }
    }

    /// <summary>Dialogs are shown modally and their default button pressed after DialogDelay ms, as a user would; messages are kept.</summary>
    public class HostUIService : IUIService
    {
        public readonly List<string> Messages = new List<string>();
        public int DialogDelay = 300;
        public event Action<Form> DialogShown;

        public DialogResult ShowDialog(Form form)
        {
            EventHandler shown = null;
            // Acts only the first time the form becomes visible, then unsubscribes so a later hide
            // or show does not start another timer.
            shown = (s, e) =>
            {
                if (!form.Visible) return;
                form.VisibleChanged -= shown;
                if (DialogShown != null) DialogShown(form);
                var timer = new Timer { Interval = DialogDelay };
                // A Windows Forms timer ticks on the UI thread inside the modal loop. It is
                // disposed on its first tick, so it fires exactly once. A dialog without a Button
                // as AcceptButton stays open.
                timer.Tick += (s2, e2) => { timer.Dispose(); var b = form.AcceptButton as Button; if (b != null) b.PerformClick(); };
                timer.Start();
            };
            form.VisibleChanged += shown;
            return form.ShowDialog();
        }

        public void ShowMessage(string message) { ShowMessage(message, null); }
        /// <summary>
        /// Messages keeps the text as given, while the console line trims trailing whitespace; a
        /// null caption prints as "[]".
        /// </summary>
        public void ShowMessage(string message, string caption) { Messages.Add(message); Console.WriteLine("[{0}] {1}", caption, message.TrimEnd()); }
        /// <summary>
        /// Returns OK whatever buttons were requested.
        /// </summary>
        public DialogResult ShowMessage(string message, string caption, MessageBoxButtons buttons) { ShowMessage(message, caption); return DialogResult.OK; }
        public void ShowError(string message) { ShowMessage(message, "error"); }
        public void ShowError(Exception ex) { ShowMessage(ex.Message, "error"); }
        public void ShowError(Exception ex, string message) { ShowMessage(message + ": " + ex.Message, "error"); }
        public bool CanShowComponentEditor(object component) { return false; }
        public bool ShowComponentEditor(object component, IWin32Window parent) { return false; }
        public bool ShowToolWindow(Guid toolWindow) { return false; }
        public IWin32Window GetDialogOwnerWindow() { return null; }
        public void SetUIDirty() { }
        public System.Collections.IDictionary Styles { get { return new System.Collections.Hashtable(); } }
    }
}
