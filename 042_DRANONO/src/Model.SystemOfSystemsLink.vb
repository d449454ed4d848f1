' Adds to the partial Model class a protected, event-wired reference to a SystemOfSystems,
' alongside the class's Entity base and its ISOSEntity and ITimeframeProvider contracts.
Imports DRANONO.UnitOps.DelegateFuncs
Imports DRANONO.UnitOps
Imports DRANONO.OptVariables
Imports DRANONO.OptData
Imports DRANONO.Eval

Imports Compression = DRANONO.FormulaUtilities.Compression
Imports CompressionFrame = DRANONO.FormulaUtilities.CompressionFrame
Imports CompressionFramePoint = DRANONO.FormulaUtilities.CompressionFramePoint

Imports Public_Functions = DRANONO.OptFunctions.PublicFuncs

Imports Common
Imports Common.EqnValueTypeDefs
Imports Common.DelegateFuncs
Imports Common.PublicFuncs
Imports Common.Time
Imports Common.ModelTime
Imports Common.Collections.CollectionExtensions
Imports Common.Util
Imports Common.Identified
Imports Common.Identified.IdentifiedObject

Partial Public Class Model
    Inherits Entities.Entity
    Implements ISOSEntity
    Implements ITimeframeProvider


#Region " ISOSEntity / SystemOfSystems Interaction "



    ''' <summary>
    ''' Because the field is WithEvents, assigning a new instance moves any Handles-based handlers
    ''' from the old instance to the new one, and setting it to Nothing detaches them.
    ''' </summary>
    Protected WithEvents mySOS As SystemOfSystems


#End Region

End Class
