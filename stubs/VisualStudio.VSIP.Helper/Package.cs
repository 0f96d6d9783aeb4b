// Stand-in for the old VSIP helper layer's package base class (Microsoft.VisualStudio.VSIP.Helper.Package),
// which no registry serves. It turns the host's IVsPackage / IOleCommandTarget calls into the protected
// virtuals a package overrides, and gives the package a service container over the host's services.
using System;
using System.ComponentModel.Design;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.Shell.Interop;
using IOleServiceProvider = Microsoft.VisualStudio.OLE.Interop.IServiceProvider;

namespace Microsoft.VisualStudio.VSIP.Helper
{
    public abstract class Package : IVsPackage, IOleCommandTarget, IServiceContainer, IDisposable
    {
        private static readonly Guid IID_IUnknown = new Guid("00000000-0000-0000-C000-000000000046");
        private readonly ServiceContainer services = new ServiceContainer();
        private IOleServiceProvider site;

        protected virtual void Initialize() { }
        protected virtual void ResetDefaults(uint flags) { }
        protected virtual int CreateTool(ref Guid guidPersistenceSlot) { return NativeMethods.E_NOTIMPL; }
        protected virtual bool QueryClose() { return true; }
        protected virtual int QueryStatus(ref Guid guidCmdGroup, uint cmds, OLECMD[] prgCmds, IntPtr pCmdText) { return NativeMethods.OLECMDERR_E_UNKNOWNGROUP; }
        protected virtual int Exec(ref Guid guidCmdGroup, uint cmdID, uint nCmdexecopt, IntPtr pvaIn, IntPtr pvaOut) { return NativeMethods.OLECMDERR_E_UNKNOWNGROUP; }
        protected virtual void Dispose(bool disposing) { if (disposing) site = null; }
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }

        /// <summary>A service the package added itself, else the host's through the site.</summary>
        public object GetService(Type serviceType)
        {
            object service = services.GetService(serviceType);
            if (service != null || site == null) return service;
            // A managed host answers directly; a native one through QueryService and the service's GUID.
            var managed = site as System.IServiceProvider;
            if (managed != null) return managed.GetService(serviceType);
            Guid sid = serviceType.GUID, iid = IID_IUnknown;
            IntPtr unknown;
            if (NativeMethods.Failed(site.QueryService(ref sid, ref iid, out unknown)) || unknown == IntPtr.Zero) return null;
            try { return Marshal.GetObjectForIUnknown(unknown); }
            finally { Marshal.Release(unknown); }
        }

        #region IVsPackage
        int IVsPackage.SetSite(IOleServiceProvider psp)
        {
            site = psp;
            if (psp != null) Initialize();
            return NativeMethods.S_OK;
        }
        int IVsPackage.QueryClose(out int pfCanClose) { pfCanClose = QueryClose() ? 1 : 0; return NativeMethods.S_OK; }
        int IVsPackage.Close() { Dispose(); return NativeMethods.S_OK; }
        int IVsPackage.GetAutomationObject(string pszPropName, out object ppDisp) { ppDisp = null; return NativeMethods.E_NOTIMPL; }
        int IVsPackage.CreateTool(ref Guid rguidPersistenceSlot) { return CreateTool(ref rguidPersistenceSlot); }
        int IVsPackage.ResetDefaults(uint grfFlags) { ResetDefaults(grfFlags); return NativeMethods.S_OK; }
        int IVsPackage.GetPropertyPage(ref Guid rguidPage, VSPROPSHEETPAGE[] ppage) { return NativeMethods.E_NOTIMPL; }
        #endregion

        #region IOleCommandTarget
        int IOleCommandTarget.QueryStatus(ref Guid pguidCmdGroup, uint cCmds, OLECMD[] prgCmds, IntPtr pCmdText) { return QueryStatus(ref pguidCmdGroup, cCmds, prgCmds, pCmdText); }
        int IOleCommandTarget.Exec(ref Guid pguidCmdGroup, uint nCmdID, uint nCmdexecopt, IntPtr pvaIn, IntPtr pvaOut) { return Exec(ref pguidCmdGroup, nCmdID, nCmdexecopt, pvaIn, pvaOut); }
        #endregion

        #region IServiceContainer
        // A promoted service is offered to the host as well, when the host takes services.
        private void Promote(Type t, object instance, ServiceCreatorCallback callback)
        {
            var hostContainer = site as IServiceContainer;
            if (hostContainer == null) return;
            if (callback != null) hostContainer.AddService(t, callback); else hostContainer.AddService(t, instance);
        }
        void IServiceContainer.AddService(Type serviceType, object serviceInstance) { services.AddService(serviceType, serviceInstance); }
        void IServiceContainer.AddService(Type serviceType, object serviceInstance, bool promote) { services.AddService(serviceType, serviceInstance); if (promote) Promote(serviceType, serviceInstance, null); }
        void IServiceContainer.AddService(Type serviceType, ServiceCreatorCallback callback) { services.AddService(serviceType, callback); }
        void IServiceContainer.AddService(Type serviceType, ServiceCreatorCallback callback, bool promote) { services.AddService(serviceType, callback); if (promote) Promote(serviceType, null, callback); }
        void IServiceContainer.RemoveService(Type serviceType) { services.RemoveService(serviceType); }
        void IServiceContainer.RemoveService(Type serviceType, bool promote)
        {
            services.RemoveService(serviceType);
            if (promote && site is IServiceContainer) ((IServiceContainer)site).RemoveService(serviceType);
        }
        object System.IServiceProvider.GetService(Type serviceType) { return GetService(serviceType); }
        #endregion
    }

    /// <summary>Stand-in for the helper layer's unmanaged-side setup, counted per package instance.</summary>
    public static class ManagedWrapper
    {
        private static int count;
        public static bool IsInitialized { get { return count > 0; } }
        public static void Initialize() { System.Threading.Interlocked.Increment(ref count); }
        public static void Terminate() { if (System.Threading.Interlocked.Decrement(ref count) < 0) count = 0; }
    }
}
