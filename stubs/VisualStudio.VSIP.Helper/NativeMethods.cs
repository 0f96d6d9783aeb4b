// Stand-in for the old VSIP helper layer's NativeMethods (HRESULT helpers, command group GUIDs, SetParent),
// which no registry serves. Under Mono there is no user32: SetParent reparents the WinForms control instead.
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Microsoft.VisualStudio.VSIP
{
    public static class NativeMethods
    {
        public const int S_OK = 0, S_FALSE = 1;
        public const int E_NOTIMPL = unchecked((int)0x80004001);
        public const int OLECMDERR_E_NOTSUPPORTED = unchecked((int)0x80040100);
        public const int OLECMDERR_E_UNKNOWNGROUP = unchecked((int)0x80040104);
        public static readonly Guid guidVSStd97 = new Guid("5efc7975-14bc-11cf-9b2b-00aa00573819");
        public static readonly Guid VSStd2K = new Guid("1496A755-94DE-11D0-8C3F-00C04FC2AAE2");

        public static bool Failed(int hr) { return hr < 0; }
        public static bool Succeeded(int hr) { return hr >= 0; }

        public static int ThrowOnFailure(int hr)
        {
            if (Failed(hr)) Marshal.ThrowExceptionForHR(hr);
            return hr;
        }

        /// <summary>Puts the control of hWndChild into the control of hWndNewParent; returns the old parent's handle.</summary>
        public static IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent)
        {
            Control child = Control.FromHandle(hWndChild), parent = Control.FromHandle(hWndNewParent);
            // A child handle that belongs to no WinForms control gives zero here and nothing
            // moves, whereas user32's SetParent takes any window handle.
            if (child == null) return IntPtr.Zero;
            IntPtr old = child.Parent == null ? IntPtr.Zero : child.Parent.Handle;
            // A zero or unknown new parent only takes the child out of its current parent control,
            // whereas user32's SetParent with a null new parent makes the desktop window the
            // parent.
            if (parent != null) parent.Controls.Add(child);
            else if (child.Parent != null) child.Parent.Controls.Remove(child);
            return old;
        }
    }
}

namespace Microsoft.VisualStudio.VSIP.Helper
{
    // Stand-ins for the helper layer's registration attributes: data that a registration tool reads off the package type.
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class InstalledProductRegistrationAttribute : Attribute
    {
        public bool UseInterface { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class DefaultRegistryRootAttribute : Attribute
    {
        public DefaultRegistryRootAttribute(string root) { Root = root; }
        public string Root { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = false)]
    public sealed class ProvideToolWindowAttribute : Attribute
    {
        public ProvideToolWindowAttribute(string name, Type toolType) { Name = name; ToolType = toolType; }
        public string Name { get; private set; }
        public Type ToolType { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class ProvideMenuResourceAttribute : Attribute
    {
        public ProvideMenuResourceAttribute(int resourceID, int version) { ResourceID = resourceID; Version = version; }
        public int ResourceID { get; private set; }
        public int Version { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class RegisterLoadKeyAttribute : Attribute
    {
        public RegisterLoadKeyAttribute(string minimumEdition, string productVersion, string productName, string companyName, int resourceId)
        {
            MinimumEdition = minimumEdition; ProductVersion = productVersion; ProductName = productName; CompanyName = companyName; ResourceId = resourceId;
        }
        public string MinimumEdition { get; private set; }
        public string ProductVersion { get; private set; }
        public string ProductName { get; private set; }
        public string CompanyName { get; private set; }
        public int ResourceId { get; private set; }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = false)]
    public sealed class RegisterAutoLoadAttribute : Attribute
    {
        public RegisterAutoLoadAttribute(string context) { Context = new Guid(context); }
        public Guid Context { get; private set; }
    }
}
