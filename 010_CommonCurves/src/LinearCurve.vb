Imports System.ComponentModel
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Common.Events.ChangeableHelper
Imports Common.Util.UtilFuncs
Imports Common.Undoing
Imports Common.Logging.LoggerFunctions
Imports Common.Events.UtilFuncs
Imports Common.Events

<Util.TypeName("linear curve")>
Public Class LinearCurve
   Inherits BasicCurveImpl

   ' default slope and default control point
   Public Const DEFAULT_SLOPE As Double = 1.0
   Public Const DEFAULT_POINT_X As Double = 0.0
   Public Const DEFAULT_POINT_Y As Double = 0.0

   Private _slope As Double
   ''' <summary>
   ''' The empty type list selects the parameterless Slope, not the overload indexed by
   ''' IUndoPack, so the undo entry's PropertyInfo takes no index arguments.
   ''' </summary>
   Private Shared SLOPE_PROP As PropertyInfo = GetType(LinearCurve).GetProperty("Slope", Type.EmptyTypes)
   Public Event ChangingSlope As EventHandler(Of LinearCurve, ModifyingValueEventArgs(Of Double))
   Public Event AfterChangingSlope As EventHandler(Of LinearCurve, ModifyingValueEventArgs(Of Double))
   Public Event ChangedSlope As EventHandler(Of LinearCurve, ModifiedValueWithUndoEventArgs(Of Double))
   Public Event ChangeSlopeCanceled As EventHandler(Of LinearCurve, ModifyValueCanceledEventArgs(Of Double))

   Private _ptX As Double
   Private Shared POINTX_PROP As PropertyInfo = GetType(LinearCurve).GetProperty("PointX", Type.EmptyTypes)
   Public Event ChangingPointX As EventHandler(Of LinearCurve, ModifyingValueEventArgs(Of Double))
   Public Event AfterChangingPointX As EventHandler(Of LinearCurve, ModifyingValueEventArgs(Of Double))
   Public Event ChangedPointX As EventHandler(Of LinearCurve, ModifiedValueWithUndoEventArgs(Of Double))
   Public Event ChangePointXCanceled As EventHandler(Of LinearCurve, ModifyValueCanceledEventArgs(Of Double))

   Private _ptY As Double
   Private Shared POINTY_PROP As PropertyInfo = GetType(LinearCurve).GetProperty("PointY", Type.EmptyTypes)
   Public Event ChangingPointY As EventHandler(Of LinearCurve, ModifyingValueEventArgs(Of Double))
   Public Event AfterChangingPointY As EventHandler(Of LinearCurve, ModifyingValueEventArgs(Of Double))
   Public Event ChangedPointY As EventHandler(Of LinearCurve, ModifiedValueWithUndoEventArgs(Of Double))
   Public Event ChangePointYCanceled As EventHandler(Of LinearCurve, ModifyValueCanceledEventArgs(Of Double))

#Region "BasicCurveImpl overrides"
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Of LinearCurve)(Me, "Name")
      End Get
   End Property
   Public Overrides Function Clone() As ICurve
      Return New LinearCurve(Me)
   End Function
#End Region


   ''' <summary>
   ''' Slope of the line
   ''' </summary>
   Public Property Slope As Double
      Get
         Return _slope
      End Get
      Set(value As Double)
         Dim changePack As New UndoPack(String.Concat("Change of Slope value from """, CStr(_slope), """ to """, CStr(value), """"))
         Slope(changePack) = value
      End Set
   End Property

   ''' <summary>
   ''' A Nothing pack throws at undos.Add before anything changes.
   ''' </summary>
   Public WriteOnly Property Slope(ByVal undos As IUndoPack) As Double
      Set(value As Double)
         ' The old value is read here, before the set call below can change _slope, so the undo
         ' entry holds the prior value.
         undos.Add(New UndoablePropertyChange(Me, SLOPE_PROP, _slope, value, New Object() {}))

         Dim evtArgs As ReasonedCancelEventArgs = SimpleSetWithCallbacks(Me, _slope, value, ChangingSlopeEvent, AfterChangingSlopeEvent, ChangedSlopeEvent, ChangeSlopeCanceledEvent, "Slope change", undos, Nothing)
         ' PropertyChanged is raised only when no handler cancelled, so bound views never show
         ' a refused value. A refused value's undo entry is taken back out of the pack.
         If Not evtArgs.Cancel Then
            RaisePropertyChanged("Slope")
         Else
            undos.Rescind()
         End If
      End Set
   End Property

   Public Property PointX As Double
      Get
         Return _ptX
      End Get
      Set(value As Double)
         ' Each plain assignment gets its own undo pack. CStr formats with the current culture,
         ' e.g. "Change of Point X value from "0" to "2.5"".
         Dim changePack As New UndoPack(String.Concat("Change of Point X value from """, CStr(_ptX), """ to """, CStr(value), """"))
         PointX(changePack) = value
      End Set
   End Property
   Public WriteOnly Property PointX(ByVal undos As IUndoPack) As Double
      Set(value As Double)
         undos.Add(New UndoablePropertyChange(Me, POINTX_PROP, _ptX, value, New Object() {}))

         Dim evtArgs As ReasonedCancelEventArgs = SimpleSetWithCallbacks(Me, _ptX, value, ChangingPointXEvent, AfterChangingPointXEvent, ChangedPointXEvent, ChangePointXCanceledEvent, "Point X change", undos, Nothing)
         If Not evtArgs.Cancel Then
            RaisePropertyChanged("PointX")
         Else
            undos.Rescind()
         End If
      End Set
   End Property


   Public Property PointY As Double
      Get
         Return _ptY
      End Get
      Set(value As Double)
         Dim changePack As New UndoPack(String.Concat("Change of Point Y value from """, CStr(_ptY), """ to """, CStr(value), """"))
         PointY(changePack) = value
      End Set
   End Property
   Public WriteOnly Property PointY(ByVal undos As IUndoPack) As Double
      Set(value As Double)
         undos.Add(New UndoablePropertyChange(Me, POINTY_PROP, _ptY, value, New Object() {}))

         Dim evtArgs As ReasonedCancelEventArgs = SimpleSetWithCallbacks(Me, _ptY, value, ChangingPointYEvent, AfterChangingPointYEvent, ChangedPointYEvent, ChangePointYCanceledEvent, "Point Y change", undos, Nothing)
         If Not evtArgs.Cancel Then
            RaisePropertyChanged("PointY")
         Else
            undos.Rescind()
         End If
      End Set
   End Property


   ''' <summary>
   ''' Returns the y value of this line at the given x value.
   ''' </summary>
   ''' <param name="atXPt">x value to sample at</param>
   Public Overrides Function Sample(ByVal atXPt As Double) As Double
      ' point slope form is m(x - x_1) + y_1
      Return (_slope * (atXPt - _ptX)) + _ptY
   End Function

   ''' <summary>
   ''' The y-intercept of this line. Is PositiveInfinity if Slope is infinite.
   ''' </summary>
   Public ReadOnly Property Intercept As Double
      Get
         ' This check must come first: an infinite slope times a PointX of 0 gives NaN. Any
         ' infinite slope, including negative infinity, returns PositiveInfinity.
         If Double.IsInfinity(_slope) Then
            Return Double.PositiveInfinity
         End If
         Try
            ' Point-slope form at x = 0. For example, slope 2 through (3, 1) gives 2 * -3 + 1 =
            ' -5.
            Return (_slope * -_ptX) + _ptY
         Catch overflowEx As System.OverflowException
            ' The sign follows slope times -PointX. A positive slope with a negative PointX
            ' gives positive infinity.
            If _slope > 0 Then
               ' try to get infinity based on direction of Slope and PointX
               If _ptX < 0 Then
                  Return Double.PositiveInfinity
               ElseIf _ptX > 0 Then
                  Return Double.NegativeInfinity
               End If
            Else
               If _ptX < 0 Then
                  Return Double.NegativeInfinity
               ElseIf _ptX > 0 Then
                  Return Double.PositiveInfinity
               End If
            End If
         End Try
      End Get
   End Property

   ''' <summary>
   ''' Only return the defined control point
   ''' </summary>
   Public Overrides Function CriticalPoints() As IReadOnlyList(Of Util.Pair(Of Double, Double))
      ' Capacity 1 because a line has exactly one defined control point.
      Dim results As New List(Of Util.Pair(Of Double, Double))(1)
      results.Add(MakePair(_ptX, _ptY))
      Return results
   End Function

   ''' <summary>
   ''' The Reset methods skip undo recording and the cancellable events; they raise only
   ''' PropertyChanged, so callers must handle undo themselves.
   ''' </summary>
   Protected Sub ResetSlope(ByVal toVal As Double)
      Me._slope = toVal
      RaisePropertyChanged("Slope")
   End Sub
   Protected Sub ResetPointX(ByVal toVal As Double)
      Me._ptX = toVal
      RaisePropertyChanged("PointX")
   End Sub
   Protected Sub ResetPointY(ByVal toVal As Double)
      Me._ptY = toVal
      RaisePropertyChanged("PointY")
   End Sub

#Region "Constructors"

   ''' <summary>
   ''' initializes the LinearCurve to have slope 1 around the point (0, 0), defined for x: [0, 10]
   ''' </summary>
   Public Sub New()
      ' The defaults define the curve on x in [0, 10], with slope 1 through (0, 0).
      Me.New(0, 10)
   End Sub

   ''' <summary>
   ''' initializes the LinearCurve with the default values
   ''' </summary>
   ''' <param name="lBound">lower bound for the curve to be defined at</param>
   ''' <param name="uBound">upper bound for the curve to be defined at</param>
   Public Sub New(ByVal lBound As Double, ByVal uBound As Double)
      Me.New(lBound, uBound, DEFAULT_SLOPE, DEFAULT_POINT_X, DEFAULT_POINT_Y)
   End Sub

   ''' <summary>
   ''' initializes the LinearCurve with specific values
   ''' </summary>
   ''' <param name="lBound">lower bound for the curve to be defined at</param>
   ''' <param name="uBound">upper bound for the curve to be defined at</param>
   ''' <param name="slope">initial slope value</param>
   ''' <param name="ptX">x value of the control point</param>
   ''' <param name="ptY">y value of the control point</param>
   Public Sub New(ByVal lBound As Double, ByVal uBound As Double, ByVal slope As Double, ByVal ptX As Double, ByVal ptY As Double)
      ' The base bounds are set before the line parameters, and no change events or undo
      ' entries are produced here.
      MyBase.New(lBound, uBound)
      _slope = slope
      _ptX = ptX
      _ptY = ptY
   End Sub

   Public Sub New(ByVal copy As LinearCurve)
      ' Used by Clone. Fields are copied directly, so the copy raises no change events, and
      ' event handlers attached to the source are not carried over.
      MyBase.New(copy)
      _slope = copy._slope
      _ptX = copy._ptX
      _ptY = copy._ptY
   End Sub

#End Region


End Class
