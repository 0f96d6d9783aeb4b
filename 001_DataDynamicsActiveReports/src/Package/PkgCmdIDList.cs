/*
 * Command identifiers for the package, declared as one uint constant list so that each command is
 * referenced by name.
 */
namespace DataDynamics.ActiveReports.Package
{
	class PkgCmdIDList
	{
		/// <summary>
		/// The values are not contiguous and not in order: cmdViewMenuExplorer is 0x537,
		/// cmdRPXConverter 0x800, the report commands 0x540 to 0x545 and the insert commands 0x600
		/// up. A new ID must therefore be checked against every existing value to avoid a clash.
		/// </summary>
		public const uint
		cmdStyleCombo = 0x12,
		cmdStyleComboFill = 0x13,
		cmdFontCombo = 0x14,
		cmdFontComboFill = 0x15,
		cmdSizeCombo = 0x16,
		cmdSizeComboFill = 0x17,
		cmdBold = 0x18,
		cmdItalic = 0x19,
		cmdUnderline = 0x1A,
		cmdLeftJustify = 0x1B,
		cmdCenterJustify = 0x1C,
		cmdRightJustify = 0x1D,
		cmdFullJustify = 0x1E,
		cmdBullets = 0x1F,
		cmdOutdent = 0x20,
		cmdIndent = 0x21,
		cmdFontColor = 0x22,
		cmdLineColor = 0x23,
		cmdLineStyle = 0x24,
        cmdToggleViewExplorer = 0x25,
        cmdViewGrid = 0x2B,
        cmdReorderGroups = 0x2C,
        cmdSameWidth = 0x32,
        cmdSameHeight = 0x33,
        cmdEditOle = 0x38,
		cmdViewMenuExplorer = 0x537,
        cmdRPXConverter = 0x800,
        cmdReportSaveLayout = 0x540,
        cmdReportLoadLayout = 0x541,
        cmdReportEditDataSource = 0x542,
        cmdReportEditSettings = 0x543,
        cmdReportWizard = 0x545,
        cmdInsertPageHF = 0x600,
        cmdInsertGroupHF = 0x601,
        cmdInsertReportHF = 0x602,
        cmdFormatBorder = 0x603,
        cmdInsertField = 0x604
		;
	};
}
