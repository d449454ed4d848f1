Option Explicit On
Option Strict On
Option Infer Off

Imports System.Drawing
Imports system.Windows.Forms

Imports Common
Imports Common.DataDefs
Imports Common.Diagnostics
Imports Common.Units.Measured
Imports Common.Units.Managed
Imports Common.Logging
Imports Common.Undoing
Imports Common.Databinding

''' <summary>
''' Represents a performance indicator in a diagram node
''' </summary>
Public MustInherit Class DiagramIndicator
	#Region "Fields"
	''' <summary>
	''' Drawn scaled to the rectangle, whatever its pixel size.
	''' </summary>
	Private ReadOnly _image As Image
	''' <summary>
	''' Node-relative. Paint adds the caller's offset, but ContainsPoint does not.
	''' </summary>
	Private _rect As Rectangle
	#End Region 'Fields

	#Region "Properties"
	''' <summary>
	''' Gets whether <paramref name="pt">this point</paramref> is within the rectangle
	''' that this indicator owns.
	''' </summary>
	''' <param name="pt">The point to check</param>
	''' <returns>True if the point is inside the region covered by this indicator, false otherwise</returns>
	Public ReadOnly Property ContainsPoint(pt As Point) As Boolean
		Get
			' No offset is applied, so pt must be in the same node-relative coordinates as
			' Location.
			Return _rect.Contains(pt)
		End Get
	End Property

	''' <summary>
	''' Gets/sets my relative location
	''' </summary>
	Public Property Location() As Point
		Get
			Return _rect.Location()
		End Get
		Set(ByVal value As Point)
			' The size is kept; only the position changes, so the size is fixed from construction.
			_rect = New Rectangle(value, _rect.Size())
			Return
		End Set
	End Property

	''' <summary>
	''' Gets my size
	''' </summary>
	Public ReadOnly Property Size() As Size
		Get
			Return _rect.Size()
		End Get
	End Property
	#End Region 'Properties

	#Region "Methods"
	''' <summary>
	''' Returns a description of the assets associated with this diagram indicator
	''' </summary>
	''' <param name="realSite">The realization for which the report should be constructed. This may be Nothing or may indicate the ever-present site.</param>
	''' <param name="unitSys">A specified unit system in which the report should be built</param>
	''' <param name="inHtml">Whether the report should be in HTML format</param>
	''' <returns>A String containing the report</returns>
	Public MustOverride Function GetTooltipText(Optional ByVal realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String

	''' <summary>
	''' Paints the indicator at the given point
	''' </summary>
	''' <param name="g">The graphics object to draw onto</param>
	''' <param name="offset">The Point designating the upper left of the area to draw onto</param>
	Public Overridable Sub Paint(g As Graphics, offset As Point)
		Dim pt As Point = _rect.Location, sz As Size = _rect.Size
		' E.g. a rect at (14,2) of 12x12 with offset (100,50) draws at (114,52), stretched to
		' 12x12.
		g.DrawImage(_image, pt.X + offset.X, pt.Y + offset.Y, sz.Width, sz.Height)
	End Sub

	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(img As Image, rect As Rectangle)
		_image = img
		_Rect = rect
	End Sub
	#End Region 'Constructor
End Class

''' <summary>
''' Shows the same text for every site, unit system and format.
''' </summary>
Public Class FixedTextResultIndicator
	Inherits DiagramIndicator

	#Region "Fields"
	Private _fixedText As String
	#End Region 'Fields

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' Returned as given; inHtml is ignored, so the caller supplies text already in the wanted
		' format.
		Return _fixedText
	End Function
	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(txt As String, img As Image, rect As Rectangle)
		MyBase.New(img, rect)
		_fixedText = txt
	End Sub
	#End Region 'Constructor
End Class

Public Class UnreliableIndicator
	Inherits DiagramIndicator

	#Region "Properties"
	Public Property UnreliableStatistics As IUnreliableStatistics
	#End Region 'Properties

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' The statistics object builds the report; unitSys is not passed on.
		Return UnreliableStatistics.UnreliableReport(realSite, inHtml)
	End Function
	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(unrelStat As IUnreliableStatistics, rect As Rectangle)
		MyBase.New(My.Resources.reliability_red, rect)
		Me.UnreliableStatistics = unrelStat
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(unrelStat As IUnreliableStatistics, loc As Point)
		' Point-only constructors in this file use a 12x12 rectangle.
		MyBase.New(My.Resources.reliability_red, New Rectangle(loc, New Size(12, 12)))
		Me.UnreliableStatistics = unrelStat
	End Sub
	#End Region 'Constructor
End Class

Public Class LoadServiceIndicator
	Inherits DiagramIndicator

	#Region "Properties"
	Public Property LoadedStatistics As ILoadedStatistics
	#End Region 'Properties

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' unitSys is not passed on; only the site and format reach the report.
		Return LoadedStatistics.LoadedReport(realSite, inHtml)
	End Function
	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(lsStat As ILoadedStatistics, rect As Rectangle)
		MyBase.New(My.Resources.load_red, rect)
		Me.LoadedStatistics = lsStat
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(lsStat As ILoadedStatistics, loc As Point)
		MyBase.New(My.Resources.load_red, New Rectangle(loc, New Size(12, 12)))
		Me.LoadedStatistics = lsStat
	End Sub
	#End Region 'Constructor
End Class

Public Class ThermalLoadServiceIndicator
	Inherits DiagramIndicator

	#Region "Properties"
	Public Property LoadedStatistics As ThermalLoadStatistics
	#End Region 'Properties

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' unitSys is not passed on here either.
		Return LoadedStatistics.LoadedReport(realSite, inHtml)
	End Function
	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(lsStat As ThermalLoadStatistics, rect As Rectangle)
		MyBase.New(My.Resources.load_red, rect)
		Me.LoadedStatistics = lsStat
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(lsStat As ThermalLoadStatistics, loc As Point)
		MyBase.New(My.Resources.load_red, New Rectangle(loc, New Size(12, 12)))
		Me.LoadedStatistics = lsStat
	End Sub
	#End Region 'Constructor
End Class

Public Class GeneratorStatIndicator
	Inherits DiagramIndicator

	#Region "Properties"
	Public Property GeneratorStatistics As GeneratorStatistics
	#End Region 'Properties

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' Unlike the reliability and load indicators, this one passes the unit system through.
		Return Me.GeneratorStatistics.GeneratorReport(realSite, unitSys, inHtml)
	End Function
	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(lsStat As GeneratorStatistics, rect As Rectangle)
		MyBase.New(My.Resources.generator_green, rect)
		Me.GeneratorStatistics = lsStat
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(lsStat As GeneratorStatistics, loc As Point)
		MyBase.New(My.Resources.generator_green, New Rectangle(loc, New Size(12, 12)))
		Me.GeneratorStatistics = lsStat
	End Sub
	#End Region 'Constructor
End Class

Public Class FossilGeneratorStatIndicator
	Inherits DiagramIndicator

	#Region "Fields"
	Private _fuelUnits As Unit
	#End Region 'Fields

	#Region "Properties"
	Public Property GeneratorStatistics As FuelBasedGeneratorStatistics
	#End Region 'Properties

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		Return Me.GeneratorStatistics.GeneratorReport(realSite, unitSys, inHtml)
	End Function
	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(lsStat As FuelBasedGeneratorStatistics, fuelUnits As Unit, rect As Rectangle)
		MyBase.New(My.Resources.generator_green, rect)
		Me.GeneratorStatistics = lsStat
		_fuelUnits = fuelUnits
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(lsStat As FuelBasedGeneratorStatistics, fuelUnits As Unit, loc As Point)
		MyBase.New(My.Resources.generator_green, New Rectangle(loc, New Size(12, 12)))
		Me.GeneratorStatistics = lsStat
		_fuelUnits = fuelUnits
	End Sub
	#End Region 'Constructor
End Class

''' <summary>
''' Represents a single performance indicator (yellow triangle) at top left of the node.
''' </summary>
Public Class PerformanceIndicator
	Inherits DiagramIndicator

	#Region "Fields"
	Private _tipTxt As String = Nothing
	#End Region 'Fields

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' The header always precedes the stored text, e.g. "x" gives the header, a rule (HTML only), then "x".
		If (Not inHtml) Then Return "Performance Indicators:" & vbCrLf & Replace(_tipTxt, "<br>", vbCrLf)
		Return "<b>Performance Indicators:</b><br><hr>" & _tipTxt
	End Function
	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor that takes the message to be displayed in the tooltip.
	''' </summary>
	Public Sub New(perfRep As String, rect As Rectangle, Optional ok As Boolean = True)
        ' ok defaults to True, giving the green image; False selects the red one.
        MyBase.New(If(ok, My.Resources.performance_green, My.Resources.performance_red), rect)
		_tipTxt = perfRep
	End Sub

	''' <summary>
	''' Constructor that takes the message to be displayed in the tooltip.
	''' </summary>
	Public Sub New(perfRep As String, loc As Point, Optional ok As Boolean = True)
		MyBase.New(If(ok, My.Resources.performance_green, My.Resources.performance_red), New Rectangle(loc, New Size(12, 12)))
		_tipTxt = perfRep
	End Sub
	#End Region 'Constructor
End Class

''' <summary>
''' Represents a grey 'H' and 'S' to indicates the presence of statistics and Simulations
''' for the component
''' </summary>
Public Class StatlessIndicator
	Inherits DiagramIndicator

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' Fixed message; all arguments are ignored.
		Return "This asset has no result statistics to display"
	End Function
	#End Region 'Methods

	#Region "Constructor"

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(rect As Rectangle)
		MyBase.New(My.Resources.graphhs, rect)
	End Sub
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(loc As Point)
		MyBase.New(My.Resources.graphhs, New Rectangle(loc, New Size(12, 12)))
	End Sub
	#End Region 'Constructor
End Class

''' <summary>
''' Shows as a red triangle, represents the tasks associated
''' with the site.
''' </summary>
Public Class TasksIndicator
	Inherits DiagramIndicator

	#Region "Properties"
	Public Property Tasks As Log
	#End Region 'Properties

	#Region "Methods"
	Public Overrides Function GetTooltipText(Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' Plain text comes straight from the log's ToString; only HTML output is tabulated.
		If (Not inHtml) Then Return Me.Tasks.ToString()
		Return Logging.UtilFuncs.HTMLTabularLogData(Me.Tasks, False, False, 8, True)
	End Function
	#End Region 'Methods

	#Region "Constructor"
	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(tasks As Log, rect As Rectangle)
		MyBase.New(My.Resources.TaskHS, rect)
		Me.Tasks = tasks
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(tasks As Log, loc As Point)
		' Chains to the rectangle constructor with a 12x12 size, like the other point-based
		' constructors.
		Me.New(tasks, New Rectangle(loc, New Size(12, 12)))
	End Sub
	#End Region 'Constructor
End Class
