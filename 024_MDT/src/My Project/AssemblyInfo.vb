Imports System.Reflection

' The program's version names its data folder, "Microgrid Design Toolkit v<version>", where
' InitializeDB looks for the specification database: the same version, and so the same folder,
' as the MDT DB Manager's (1.4.2799.0, the current database format).
<Assembly: AssemblyTitle("MDT Command Line")>
<Assembly: AssemblyProduct("MDT")>
<Assembly: AssemblyVersion("1.4.2799.0")>
<Assembly: AssemblyFileVersion("1.4.2799.0")>
