Option Strict Off

Imports Common.Entities
Imports Common.Events
Imports Common.Time
Imports Common.Util
Imports Common.Collections
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports DRANONO.Time
Imports DRANONO.Collections.Generic
Imports Common.Exceptions
Imports System.Numerics
Imports DRANONO.Numeric
Imports DRANONO.XML

Partial Public Class ResultViewManager
  Inherits Entity

#Region " Events "


#Region "Selected Run Info"



#End Region


#End Region

End Class
