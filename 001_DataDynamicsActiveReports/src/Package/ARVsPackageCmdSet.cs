using DataDynamics.ActiveReports.Design;

namespace DataDynamics.ActiveReports.Package
{
	/// <summary>
	/// Command ids of the package's command group (GuidList.guidARVsPackageCmdSet). Ids that PkgCmdIDList
	/// already names are taken from it; the ids routed to the report designer are the designer's own.
	/// </summary>
	internal enum ARVsPackageCmdSet : uint
	{
		variablesCmd = DesignerCommands.Variables,
		parametersCmd = DesignerCommands.Parameters,
		fieldsCmd = DesignerCommands.Fields,
		fontsCmd = DesignerCommands.Fonts,
		colorsCmd = DesignerCommands.Colors,
		imagesCmd = DesignerCommands.Images,
		stylesCmd = DesignerCommands.Styles,
		controlsCmd = DesignerCommands.Controls,
		reportsCmd = DesignerCommands.Reports,
		sizeToGridCmd = DesignerCommands.SizeToGrid,
		sizeToHeightCmd = PkgCmdIDList.cmdSameHeight,
		sizeToWidthCmd = PkgCmdIDList.cmdSameWidth,
		reportCmd = PkgCmdIDList.cmdViewMenuExplorer,
		codeCmd = PkgCmdIDList.cmdToggleViewExplorer,
		whatsThisCmd = 0x710,
		codeModuleCmd = 0x711,
		printArrowsCmd = 0x712,
		sizeToDesignCmd = 0x713,
		xmlSchemaCmd = PkgCmdIDList.cmdRPXConverter
	}
}
