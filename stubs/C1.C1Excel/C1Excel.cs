// Stand-in for ComponentOne C1.C1Excel (outside library, not served by any registry). The
// program's files only import this namespace (040 NullWaterDiagramNode, ucDiagram.DesignOptionHandlers/.ComponentHighlighting,
// ucEditMGDesignOptions.Properties; 044 frmGetUnsupportabilityDate, frmTMOBase.RunRecordsAndSolverListeners) and use none of its
// types, so the stand-in holds the namespace alone.
namespace C1.C1Excel
{
}
