Option Strict Off

Imports DRANONO.UnitsNet
Imports DRANONO.UnitsNet.Units
Imports DRANONO.UnitConverter
Imports DRANONO.RegionsAndLocalization
Imports Ganss.Excel
Imports System.Text.Json
Imports DRANONO.OptionParams
Imports Common.DataPerYearManagement
Imports Constants = DRANONO.LookupConstants
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Exceptions
Imports sts = System.Threading
Imports Common.StringExtensions
Imports Common.Collections
Imports Common.Mathematics
Imports Common.Events
Imports Common.Databinding
Imports System.Runtime.Remoting
Imports xls = Common.Util
Imports evts = Common.Events.UtilFuncs
Imports excp = Common.Exceptions.UtilFuncs

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider

#Region "Model Events"

#End Region

End Class
