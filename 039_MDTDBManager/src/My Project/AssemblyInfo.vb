Imports System.Reflection

' The manager's version is the database format it updates to (frmChoosePrevDB.ExecuteUpdate
' writes it to VersionInfo); 1.4.2799.0 is its last update step and the version row of the
' current schema (038_MDT/src/Database/SpecificationDB.sql).
<Assembly: AssemblyTitle("MDT DB Manager")>
<Assembly: AssemblyProduct("MDT DB Manager")>
<Assembly: AssemblyVersion("1.4.2799.0")>
<Assembly: AssemblyFileVersion("1.4.2799.0")>
