Imports Common.Databinding
Imports Common.Entities

''' <summary>
'''   Represents a <see cref="IResponseExtractor">IResponseExtractor</see> which simply returns the 
'''   <see cref="Constraint">Constraint</see> from the <see cref="SystemOfSystems" /> owner of 
'''   <see cref="ResponseSet.Owner">Owner</see> 
'''   passed in (<see cref="MultiSameConstraintResponseExtractor" />).  Doing so fails if the 
'''   <see cref="Constraint">Constraint</see> given to it on 
'''   creation does not exist in <see cref="SystemOfSystems" /> owner of <see cref="ResponseSet.Owner">Owner</see>,
'''   with the primary example through calling <see cref="FindConstraint" /> failing given a <see cref="ResponseSet" />.
''' </summary>
Public Class MultiSameConstraintResponseExtractor : Implements IResponseExtractor

   ''' <inheritdoc cref="IResponseExtractor.Response" />
   Public ReadOnly Property Response(respSet As ResponseSet) As Response Implements IResponseExtractor.Response
      Get
         ' Nothing means no equivalent constraint exists in this response set, and the response is
         ' then Nothing as well.
         Dim con As Constraint = FindConstraint(respSet)
         If con Is Nothing Then Return Nothing

         Return respSet.Response(con)
      End Get
   End Property

   ''' <summary>
   '''   All of the <see cref="Constraint">Constraints</see> given to it on creation of this extractor and then added by
   '''   <see cref="FindConstraint" />.
   '''   The <see cref="SystemOfSystems" /> owner of <see cref="ResponseSet.Owner">ResponseSet owner</see> will be 
   '''   used as the key.
   ''' </summary>
   Private ReadOnly _cons As New UIDDictionary(Of IEntity, Constraint)(10)

   ''' <summary>
   '''   The main <see cref="Constraint">Constraint</see> that was given to it on creation of this extractor.
   ''' </summary>
   Public ReadOnly Property MainConstraint As Constraint
      Get
         ' This assumes the first entry is the one added by the constructor.
         Return _cons.First().Value
      End Get
   End Property

   ''' <summary>
   '''   Finds the corresponding <see cref="Constraint">Constraint</see> given to it on creation of this extractor and 
   '''   then added to the <see cref="SystemOfSystems" /> owner of <see cref="ResponseSet.Owner">ResponseSet owner</see>.
   ''' </summary>
   ''' <param name="respSet">The <see cref="ResponseSet">ResponseSet</see> in which to look.</param>
   ''' <returns>
   '''   The corresponding <see cref="Constraint">Constraint</see> given to it on creation of this extractor and then 
   '''   added.
   ''' </returns>
   Protected Function FindConstraint(respSet As ResponseSet) As Constraint
      Dim con As Constraint = Nothing
      ' The cache is keyed by the response set's owner, so each owner is searched at most once
      ' once a match is found.
      If _cons.TryGetValue(respSet.Owner, con) Then Return con

      Dim reqCon As Constraint = MainConstraint

      For Each con In respSet.Constraints
         ' Matching ignores unique identifiers, so a copy of the constraint with new IDs still
         ' matches. The first equivalent constraint wins.
         If con.NonGUIDEquals(reqCon) Then
            _cons.Add(respSet.Owner, con)
            Return con
         End If
      Next

      ' A miss is not cached, so the next call for the same owner searches again.
      Return Nothing
   End Function

   ''' <summary>
   '''   Main constructor.
   ''' </summary>
   ''' <param name="mainCon">The main constraint from the main SOS.</param>
   Public Sub New(mainCon As Constraint)
      ' The main constraint is keyed by its own owner, which makes it the entry MainConstraint
      ' returns.
      _cons.Add(mainCon.Owner, mainCon)
   End Sub

End Class 'MultiSameConstraintResponseExtractor
