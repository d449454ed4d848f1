Imports Common.Databinding
Imports Common.Entities

'''<summary>
'''   Represents a <see cref="IResponseExtractor">IResponseExtractor</see> which simply searches for the 
'''   <see cref="Resource">Resource</see> from the <see cref="SystemOfSystems">SystemOfSystems</see> owner of
'''   <see cref="Resource.Owner">Resource owner</see> with the primary method being
'''   <see cref="FindResource" />  (<see cref="MultiSameResourceResponseExtractor" />).  
''' </summary>
Public Class MultiSameResourceResponseExtractor : Implements IResponseExtractor

   ''' <inheritdoc cref="IResponseExtractor.Response" />
   Public ReadOnly Property Response(respSet As ResponseSet) As Response Implements IResponseExtractor.Response
      Get
         ' Nothing means no corresponding resource was found, and the response is then Nothing as
         ' well.
         Dim con As Resource = FindResource(respSet)
         If con Is Nothing Then Return Nothing

         Return respSet.Response(con)
      End Get
   End Property

   ''' <summary>
   '''   All of the <see cref="Resource">Resources</see> given to it on creation of this extractor
   '''   and then added by <see cref="FindResource" />.
   '''   The <see cref="SystemOfSystems" /> owner of <see cref="Resource.Owner">Resource owner</see>
   '''   will be used as the key.
   ''' </summary>
   Private ReadOnly _ress As New UIDDictionary(Of IEntity, Resource)(10)

   ''' <summary>
   '''   The main <see cref="Resource">Resource</see> that was given to it on creation of this extractor.
   ''' </summary>
   Public ReadOnly Property MainResource As Resource
      Get
         ' This assumes the first entry is the one added by the constructor, which is the main
         ' resource.
         Return _ress.First().Value
      End Get
   End Property

   ''' <summary>
   '''   Finds the corresponding <see cref="Resource">Resource</see> given to it on creation of this extractor and then 
   '''   added to the <see cref="SystemOfSystems">SystemOfSystems</see> owner of 
   ''' <see cref="Resource.Owner">Resource owner</see>.
   ''' </summary>
   ''' <param name="respSet">The <see cref="ResponseSet">ResponseSet</see> in which to look.</param>
   ''' <returns>The corresponding <see cref="Resource">Resource</see> from the 
   '''          <see cref="SystemOfSystems.Resources">corresponding list</see>.</returns>
   Protected Function FindResource(respSet As ResponseSet) As Resource

      Return Nothing
   End Function

   ''' <summary>
   '''   Main constructor.
   ''' </summary>
   ''' <param name="mainRes">The main <see cref="Resource">Resource</see> from the main SOS.</param>
   Public Sub New(mainRes As Resource)
      ' The main resource is keyed by its own owner, which makes it the entry MainResource
      ' returns.
      _ress.Add(mainRes.Owner, mainRes)
   End Sub

End Class 'MultiSameResourceResponseExtractor
