Imports System.Collections.Generic
Imports System.ComponentModel
Imports Common.Util
Imports Common.Undoing
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Logging

''' <summary>
''' Represents a generic y=f(x) function over some range. 
''' It can be continuous or discrete.
''' </summary>
Public Interface ICurve
    Inherits INotifyPropertyChanged

#Region "UPPER AND LOWER BOUNDS"
    ''' <summary>
    ''' Before modifying the lower bound...
    ''' </summary>
    Event ChangingLowerBound As EventHandler(Of ICurve, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' After modifying the lower bound...
    ''' </summary>
    Event AfterChangingLowerBound As EventHandler(Of ICurve, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' After successfully modifying the lower bound...
    ''' </summary>
    Event ChangedLowerBound As EventHandler(Of ICurve, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' If modifying the lower bound was canceled.
    ''' </summary>
    Event ChangeLowerBoundCanceled As EventHandler(Of ICurve, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Before modifying the upper bound...
    ''' </summary>
    Event ChangingUpperBound As EventHandler(Of ICurve, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' After modifying the upper bound...
    ''' </summary>
    Event AfterChangingUpperBound As EventHandler(Of ICurve, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' After successfully modifying the upper bound...
    ''' </summary>
    Event ChangedUpperBound As EventHandler(Of ICurve, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' If modifying the upper bound was canceled.
    ''' </summary>
    Event ChangeUpperBoundCanceled As EventHandler(Of ICurve, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' The lowest value we will return for y = Sample(x).
    ''' </summary>
    Property LowerBound As Double
    ''' <summary>
    ''' The highest value we will return for y = Sample(x).
    ''' </summary>
    Property UpperBound As Double
    ''' <summary>
    ''' Automatically sets the LowerBound within an undoable step.
    ''' </summary>
    WriteOnly Property LowerBound(ByVal undos As IUndoPack) As Double
    ''' <summary>
    ''' Automatically sets the UpperBound within an undoable step.
    ''' </summary>
    WriteOnly Property UpperBound(ByVal undos As IUndoPack) As Double

    ''' <summary>
    ''' Suggests a good min and max value to use for displaying this curve; for example from Common.Controls.CurveEditorPanel,
    ''' and probably also anything else that requires preset bounds. This function could just always return this.LowerBound and this.UpperBound,
    ''' but if you want to reasonably display the curve you need to expand the upper and lower bounds. For example, if I want to display
    ''' a Line Curve with lowerbound 3 and upperbound 20, I may want the displayed range to be 2 to 21 so I can clearly see the endpoints.
    ''' (Maybe the line is being displayed behind another curve that has the actual range.)
    ''' Alternately, some curves might want to limit or restrict the bounds and view better, maybe between (-1, 1) which may require 
    ''' changing the actual underlying values (but those don't have to be what we actually then use).
    ''' The return value is the LowerBound and UpperBound to nicely display the curve.
    ''' </summary>
    Function PreferredDisplayRange() As Pair(Of Double, Double)
#End Region
    ''' <summary>
    ''' Given the input x-coordinate, return the output value y=f(x). Returns a value betwen the curve's lower and upper bounds.
    ''' </summary>
    ''' <param name="atPt">The input x-coordinate.</param>
    ''' <returns>The output value y=f(x).</returns>
    Function Sample(ByVal atPt As Double) As Double

    ''' <summary>
    ''' Unique name used to identify this type uniquely.
    ''' </summary>
    ReadOnly Property TypeName As String

    ''' <summary>
    ''' Creates a deep copy of this ICurve.
    ''' </summary>
    Function Clone() As ICurve
    ''' <summary>
    ''' Check this ICurve object's various states to make sure they are valid.
    ''' </summary>
    Function CheckCurve(Optional ByVal errLog As Log = Nothing) As Log

    ''' <summary>
    ''' Returns critical points on the curve. This is important for the "deep" sampling method,
    ''' which includes these points. Do not include the boundary points here, but rather
    ''' any special and critical points on the curve (usually the high and low points). Also
    ''' specify where the high or low points might lie on a horizontal asymptote.
    ''' </summary>
    Function CriticalPoints() As IReadOnlyList(Of Pair(Of Double, Double))

    ''' <summary>
    ''' Determines whether or not this curve is discrete or continuous.
    ''' </summary>
    ReadOnly Property IsDiscrete As Boolean
End Interface
