Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Implementation of the IResponseExtractor interface that obtains from a response set the response
''' associated with a given suboption dependency.
''' </summary>
''' <remarks></remarks>
Public Class SuboptionDependencyResponseExtractor
  Implements IResponseExtractor

  ''' <summary>
  ''' Fixed at construction. Response always indexes the given set by this same dependency.
  ''' </summary>
  Private ReadOnly _sod As SuboptionDependency

  Public ReadOnly Property Response(ByVal from As ResponseSet) As Response Implements IResponseExtractor.Response
    Get
      Return from.Response(_sod)
    End Get
  End Property

  Public Sub New(ByVal forSOD As SuboptionDependency)
    _sod = forSOD
  End Sub

End Class
