' Declares shared, read-only values for ResultViewManager: one empty keyed collection of
' SOSUpgradeConfiguration and a fixed palette of seven colors.
Option Strict On
Option Explicit On

Imports Common.Entities
Imports Common.Events
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.Identified
Imports Common.Serialization
Imports Common.Util
Imports Common.Exceptions
Imports Common.Reflection


Partial Public Class ResultViewManager
	Inherits Entity

#Region "Fields"

	''' <summary>
	''' One instance is shared by every ResultViewManager. ReadOnly fixes only the reference, so any
	''' item added to this collection would be seen by all of them.
	''' </summary>
	Private Shared ReadOnly EMPTY_KEYED_COL As UIDKeyedCollection(Of SOSUpgradeConfiguration) = New UIDKeyedCollection(Of SOSUpgradeConfiguration)

	''' <summary>
	''' ny kontursfarver
	''' </summary>
	Private Shared ReadOnly SERIES_COLORS As Color() = {System.Drawing.Color.DarkSlateGray, System.Drawing.Color.CadetBlue, System.Drawing.Color.SaddleBrown, System.Drawing.Color.DarkKhaki, System.Drawing.Color.Silver, System.Drawing.Color.OliveDrab, System.Drawing.Color.Aquamarine}

#End Region

#Region "Events"

#Region "SolverRunInfoEvents"

#End Region

#End Region

End Class
