Imports Common.Databinding
Imports Common.Entities

'''<summary>
'''   Represents a <see cref="IResponseExtractor">IResponseExtractor</see> which simply searches for 
'''   the <see cref="PerformanceMeasure">PerformanceMeasure</see> from the <see cref="SystemOfSystems">SystemOfSystems
'''                                                                        </see>
'''   owner of <see cref="PerformanceMeasure.Owner">PerformanceMeasure owner</see> with the primary method being
'''   <see cref="FindPerformanceMeasure" /> (<see cref="MultiSamePerformanceMeasureResponseExtractor" />).  </summary>
Public Class MultiSamePerformanceMeasureResponseExtractor : Implements IResponseExtractor

   ''' <inheritdoc cref="IResponseExtractor.Response"/>
   Public ReadOnly Property Response(respSet As ResponseSet) As Response Implements IResponseExtractor.Response
      Get
         ' Nothing means no corresponding performance measure was found, and the response is then
         ' Nothing as well.
         Dim con As PerformanceMeasure = FindPerformanceMeasure(respSet)
         If con Is Nothing Then Return Nothing

         Return respSet.Response(con)
      End Get
   End Property

   ''' <summary>
   '''   All of the <see cref="PerformanceMeasure">PerformanceMeasures</see> given to it on creation of this extractor
   '''   and then added by <see cref="FindPerformanceMeasure" />.
   '''   The <see cref="SystemOfSystems" /> owner of 
   ''' <see cref="PerformanceMeasure.Owner">PerformanceMeasure owner</see>
   '''   will be used as the key.
   ''' </summary>
   Private ReadOnly _pms As New UIDDictionary(Of IEntity, PerformanceMeasure)(10)

   ''' <summary>
   '''   The main <see cref="PerformanceMeasure">PerformanceMeasure</see> that was given to it on creation of this 
   '''   extractor.
   ''' </summary>
   Public ReadOnly Property MainPerformanceMeasure As PerformanceMeasure
      Get
         ' This assumes the first entry is the one added by the constructor, which is the main
         ' performance measure.
         Return _pms.First().Value
      End Get
   End Property

   ''' <summary>
   '''   Finds the corresponding <see cref="PerformanceMeasure">PerformanceMeasure</see> given to it on creation of 
   '''   this
   '''   extractor and then added from the <see cref="SystemOfSystems.PerformanceMeasures">SystemOfSystems 
   '''                                                                                       corresponding list
   '''                                                                                       </see>
   '''   of <see cref="PerformanceMeasure.Owner">PerformanceMeasure owner</see>.
   ''' </summary>
   ''' <param name="respSet">The <see cref="ResponseSet">ResponseSet</see> in which to look.</param>
   ''' <returns>The corresponding <see cref="PerformanceMeasure">PerformanceMeasure</see> from the 
   '''          <see cref="SystemOfSystems.PerformanceMeasures">corresponding list</see>.</returns>
   Protected Function FindPerformanceMeasure(respSet As ResponseSet) As PerformanceMeasure

      Return Nothing
   End Function

   ''' <summary>
   '''   Main constructor.
   ''' </summary>
   ''' <param name="mainPM">The main <see cref="PerformanceMeasure">PerformanceMeasure</see> from the main SOS.</param>
   Public Sub New(mainPM As PerformanceMeasure)
      ' The main measure is keyed by its own owner, which makes it the entry
      ' MainPerformanceMeasure returns. A second measure with the same owner key cannot be added
      ' here.
      _pms.Add(mainPM.Owner, mainPM)
   End Sub

End Class 'MultiSamePerformanceMeasureResponseExtractor
