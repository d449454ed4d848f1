Imports System.Reflection

' The splash, About box and title read the product, title and version; the version is also the one
' written into saved files and read back by the loaders, which take files from before 1.2.2245 for
' older layouts (TMODriver.LoadOutput). 1.2.2810 is the newest file layout the loaders know (Response).
<Assembly: AssemblyTitle("DRANONO")>
<Assembly: AssemblyProduct("DRANONO")>
<Assembly: AssemblyVersion("1.2.2810.0")>
<Assembly: AssemblyFileVersion("1.2.2810.0")>
