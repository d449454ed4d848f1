Imports Common

' ***********************************************************************************************
''' <summary>
''' A collection of classes that implement the <see cref="IResponseExtractor"/> interface.
''' </summary>
' ***********************************************************************************************
''' <summary>
''' Defines the methods needed to extract a reliability measure response value from a response set.
''' </summary>
Public Class ReliabilityMeasureResponseExtractor
  Implements IResponseExtractor

  ' Defines the reliability measure to be extracted
  Private ReadOnly _relMeas As ReliabilityMeasure

  ' *********************************************************************************************
  ''' <summary>
  ''' Returns the response associated with the measure of interest from 'fromSet'.
  ''' </summary>
  ''' <param name="from">
  ''' The set from which to retrieve the response.
  ''' </param>
  ''' <returns>
  ''' The response associated with the measure implemented by the class implementing this interface
  ''' in 'from' assuming that it was defined as a result of a response function to extract and
  ''' aggregate the measure of interest or a null response.
  ''' </returns>
  Public ReadOnly Property Response(from As ResponseSet) As Response Implements IResponseExtractor.Response
    Get
      ' The lookup is keyed by the measure object passed at construction. The set decides what
      ' comes back when that measure has no entry.
      Return from.Response(_relMeas)
    End Get
  End Property

  ' *********************************************************************************************
  ''' <summary>
  ''' Creates an instance of this class.
  ''' </summary>
  ''' <param name="forRelMeas">
  ''' Identifies the measure whose response is of interest.
  ''' </param>
  Public Sub New(forRelMeas As ReliabilityMeasure)

    ' The field is ReadOnly, so an extractor always reads the same measure. No null check is
    ' made here.
    _relMeas = forRelMeas

  End Sub

End Class

' ***********************************************************************************************
''' <summary>
''' Defines the methods needed to extract a resource (e.g. system weight) response value from a response set.
''' </summary>
Public Class ResourceResponseExtractor
  Implements IResponseExtractor

  ' Defines the resource to be extracted
  Private ReadOnly _res As Resource

  ' *********************************************************************************************
  ''' <summary>
  ''' Returns the response associated with the resource of interest from 'fromSet'.
  ''' </summary>
  ''' <param name="from">
  ''' The set from which to retrieve the response.
  ''' </param>
  ''' <returns>
  ''' The response associated with the measure implemented by the class implementing this interface
  ''' in 'from' assuming that it was defined as a result of a response function to extract and
  ''' aggregate the measure of interest or a null response.
  ''' </returns>
  Public ReadOnly Property Response(from As ResponseSet) As Response Implements IResponseExtractor.Response
    Get
      ' The lookup is keyed by the resource object passed at construction. The set decides what
      ' comes back when that resource has no entry.
      Return from.Response(_res)
    End Get
  End Property

  ' *********************************************************************************************
  ''' <summary>
  ''' Creates an instance of this class.
  ''' </summary>
  ''' <param name="forRes">
  ''' Identifies the resource whose response is of interest.
  ''' </param>
  Public Sub New(forRes As Resource)

    ' The field is ReadOnly, so an extractor always reads the same resource. No null check is
    ' made here.
    _res = forRes

  End Sub

End Class
