Imports MDT.Utils
Imports TSDC = MDT.SimplifiedDataClasses
Imports System.Drawing
Imports Common
Imports Common.Util


Partial Public Class Bus
    Inherits Node

#Region "Eventos"

    ' PropaneGenerators
    'eólica

#End Region


End Class
