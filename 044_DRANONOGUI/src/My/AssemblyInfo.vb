Imports System.Reflection

' The main window's title reads the title and version (frmMain.ManageFormTitle), the splash and
' About box the product name, from which it drops the "Technology Management Optimization -"
' prefix, and the version. 1.2.2810.0 is the newest version the code marks (Response.Deserialize);
' files are saved as this version, so loads pick the newest serializers (TMODriver's dispatchers)
' and take files from before 1.2.2245 for older layouts (TMODriver.LoadOutput).
<Assembly: AssemblyTitle("DRANONO")>
<Assembly: AssemblyProduct("Technology Management Optimization - DRANONO")>
<Assembly: AssemblyVersion("1.2.2810.0")>
<Assembly: AssemblyFileVersion("1.2.2810.0")>
