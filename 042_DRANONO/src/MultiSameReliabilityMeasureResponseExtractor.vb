Imports Common.Databinding
Imports Common.Entities

'''<summary>
'''   Represents a <see cref="IResponseExtractor">IResponseExtractor</see> which simply searches for 
'''   the <see cref="ReliabilityMeasure">ReliabilityMeasure</see> from the <see cref="SystemOfSystems">SystemOfSystems
'''                                                                        </see>
'''   owner of <see cref="ReliabilityMeasure.Owner">ReliabilityMeasure owner</see> with the primary method being
'''   <see cref="FindReliabilityMeasure" />  (<see cref="MultiSameReliabilityMeasureResponseExtractor" />).  
''' </summary>
Public Class MultiSameReliabilityMeasureResponseExtractor : Implements IResponseExtractor

   ''' <inheritdoc cref="IResponseExtractor.Response" />
   Public ReadOnly Property Response(respSet As ResponseSet) As Response Implements IResponseExtractor.Response
      Get
         ' Nothing means no corresponding reliability measure was found, and the response is then
         ' Nothing as well.
         Dim con As ReliabilityMeasure = FindReliabilityMeasure(respSet)
         If con Is Nothing Then Return Nothing

         Return respSet.Response(con)
      End Get
   End Property

   ''' <summary>
   '''   All of the <see cref="ReliabilityMeasure">ReliabilityMeasures</see> given to it on creation of this extractor
   '''   and then added by <see cref="FindReliabilityMeasure" />.
   '''   The <see cref="SystemOfSystems" /> owner of 
   ''' <see cref="ReliabilityMeasure.Owner">ReliabilityMeasure owner</see>
   '''   will be used as the key.
   ''' </summary>
   Private ReadOnly _rms As New UIDDictionary(Of IEntity, ReliabilityMeasure)(10)

   ''' <summary>
   '''   The main <see cref="ReliabilityMeasure">ReliabilityMeasure</see> that was given to it on creation of this 
   '''   extractor.
   ''' </summary>
   Public ReadOnly Property MainReliabilityMeasure As ReliabilityMeasure
      Get
         ' This assumes the first entry is the one added by the constructor, which is the main
         ' reliability measure.
         Return _rms.First().Value
      End Get
   End Property

   ''' <summary>
   '''   Finds the corresponding <see cref="ReliabilityMeasure">ReliabilityMeasure</see> given to it on creation of 
   '''   this
   '''   extractor and then added to the <see cref="SystemOfSystems">SystemOfSystems</see> owner of 
   '''   <see cref="ReliabilityMeasure.Owner">ReliabilityMeasure owner</see>.
   ''' </summary>
   ''' <param name="respSet">The <see cref="ResponseSet">ResponseSet</see> in which to look.</param>
   ''' <returns>The corresponding <see cref="ReliabilityMeasure">ReliabilityMeasure</see> from the 
   '''          <see cref="SystemOfSystems.ReliabilityMeasures">corresponding list</see>.</returns>
   Protected Function FindReliabilityMeasure(respSet As ResponseSet) As ReliabilityMeasure

      Return Nothing
   End Function

   ''' <summary>
   '''   Main constructor.
   ''' </summary>
   ''' <param name="mainRM">The main <see cref="ReliabilityMeasure">ReliabilityMeasure</see> from the main SOS.</param>
   Public Sub New(mainRM As ReliabilityMeasure)
      ' The main measure is keyed by its own owner, which makes it the entry
      ' MainReliabilityMeasure returns.
      _rms.Add(mainRM.Owner, mainRM)
   End Sub

End Class 'MultiSameReliabilityMeasureResponseExtractor
