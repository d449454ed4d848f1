' Presents a Normalizer's Normalize computation as a curve. The base class receives the bounds,
' and the three properties hold what each sample passes to Normalize. Clone goes through the copy
' constructor, which assigns the same Normalizer, function and data to the new curve.
Imports Common.Curves
Imports Common.Util

''' <summary>Implements the curve interface/provides a tuner for the Normalize function.</summary>
<TypeNameAttribute("normalizer curve")> _
Public Class NormalizerCurve
  Inherits BasicCurveImpl

  Public Property ResponseFunction As ResponseFunction

  Public Property ResponseData As ResponseData

  Public Property Normalizer As Normalizer

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of NormalizerCurve)(Me, "Name")
    End Get
  End Property

  Public Overrides Function Clone() As ICurve
    Return New NormalizerCurve(Me)
  End Function

  Public Overrides Function Sample(atPt As Double) As Double
    ' Normalizer must be set before sampling; the result comes entirely from Normalize on the
    ' stored function and data.
    Return Normalizer.Normalize(atPt, ResponseFunction, ResponseData)
  End Function

  Public Sub New(norm As Normalizer,
                 respFunc As ResponseFunction,
                 respData As ResponseData,
                 lowerBound As Double, upperBound As Double)
    MyBase.New(lowerBound, upperBound)
    Normalizer = norm
    ResponseData = respData
    ResponseFunction = respFunc
  End Sub

  Public Sub New(copy As NormalizerCurve)
    ' The cast picks the base constructor overload that takes a BasicCurveImpl.
    MyBase.New(CType(copy, BasicCurveImpl))
    Normalizer = copy.Normalizer
    ResponseData = copy.ResponseData
    ResponseFunction = copy.ResponseFunction
  End Sub
End Class
