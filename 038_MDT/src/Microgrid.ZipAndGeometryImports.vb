Option Strict On
Option Explicit On
Option Infer Off

Imports Common
Imports Common.Util
Imports Common.Events
Imports Common.Databinding
Imports ICSharpCode.SharpZipLib.Zip
Imports Common.Collections
Imports System.Numerics
Imports Common.Math.Geometry

Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity

End Class
