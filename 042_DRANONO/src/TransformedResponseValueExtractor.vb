Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Implementation of the IResponseValueExtractor interface that will determine response values directly
''' from a given tag without reference to any particular technology contribution.
''' Details concerning the class may be found in the documentation of the IResponseValueExtractor interface.
''' </summary>
''' <remarks></remarks>
Public Class TransformedResponseValueExtractor
  Implements IResponseValueExtractor

  ''' <summary>
  ''' Fixed at construction. ResponseValue always indexes the given set by this same tag, so
  ''' respSet must not be Nothing.
  ''' </summary>
  Private ReadOnly _respTag As String

  ''' <summary>
  ''' Computes the value for a response from a response set using the
  ''' associated tag to determine the proper response to extract. This method just indexes into
  ''' the given response set with the response tag of the extractor and returns that.
  ''' </summary>
  ''' <param name="respSet">Response Set that defines the value</param>
  ''' <returns>Value of the response in the response set.</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property ResponseValue(ByVal respSet As ResponseSet) As Double Implements IResponseValueExtractor.ResponseValue
    Get
      Return respSet(_respTag)
    End Get
  End Property

  Public Sub New(ByVal respTag As String)
    _respTag = respTag
  End Sub

End Class
