/*
 * Declares two internal bit-flag enums; each member is a distinct power of two, so members combine
 * by bitwise OR.
 */
using System;

namespace DataDynamics.ActiveReports.Package
{

	#region Toolbox Item 

	[Flags]
		internal enum ToolboxItemInfoFlags
	{
		DELETEBITMAP = 0x0001,
		DONTPERSIST = 0x0002,
		CANTREMOVE = 0x0004,
		IMAGEINDEX = 0x0008
	}

	#endregion

	#region Enumerations

	[Flags]
	internal enum PackageResetFlags
	{
	    ToolboxItems = 0x0001,
	    ToolboxSetup = 0x0002,
	    AddStdPreviewer = 0x0004,
	}

	#endregion
}
