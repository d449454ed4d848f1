Imports System.Reflection

' The program's version names its data folder, "Microgrid Design Toolkit v<version>", where
' MDT.UtilFuncs.InitializeDB looks for the specification database (My.Application.Info reads the
' entry assembly): the same version, and so the same folder, as the command line's (1.4.2799.0).
<Assembly: AssemblyTitle("MDT")>
<Assembly: AssemblyProduct("MDT")>
<Assembly: AssemblyVersion("1.4.2799.0")>
<Assembly: AssemblyFileVersion("1.4.2799.0")>
