Imports Common.Collections

''' <summary>
'''   Provides a <see cref="SystemOfSystems">specific SOS</see> and then extracts something within it.
'''   It assumes the SOS exists at each outer SOS and then extracts the corresponding information.
''' </summary>
Public Class MultiSameSOSExtractor

   '''<summary>The main <see cref="SystemOfSystems">SOS</see>.</summary>
   Public ReadOnly Property MainSOS As SystemOfSystems
      Get
         ' FirstOrDefault gives Nothing only if the set is empty, which the constructor prevents.
         Return _soss.FirstOrDefault
      End Get
   End Property

   ''' <summary>
   '''   Attempts to find the <paramref name="sos">given SOS</paramref> among the SOSs that are the same as the 
   '''   <see cref="MainSOS">main SOS</see>.
   '''   It will only return the main SOS if the given SOS is found to be the same as it.
   ''' </summary>
   ''' <param name="sos">The corresponding SOS from the outer SOS.</param>
   ''' <returns>The main SOS if the given SOS is the same as it, otherwise Nothing.</returns>
   Protected Function FindSOS(ByVal sos As SystemOfSystems) As SystemOfSystems
      ' Reading MainSOS once keeps every comparison below against the same instance.
      Dim mainSOS As SystemOfSystems = Me.MainSOS
      ' if they're the same reference, its simple
      If sos Is mainSOS Then Return mainSOS
      ' in other cases, we need to see if the provided SOS is the same as 
      ' one we are looking for. We either have found it already or we 
      ' need to find it.
      ' if we've already found it, then just say so
      If _soss.Contains(sos) Then Return mainSOS
      ' in other cases, if the SOSs are equivalent with the main SOS (ignoring GUIDs),
      ' then we have a new "same" SOS to add. 
      If mainSOS.NonGUIDEquals(sos) Then
         _soss.Add(sos)
         Return mainSOS
      End If
      ' A non-equivalent system of systems is not remembered, so later calls test it again.
      Return Nothing
   End Function

   '''<summary>The list of same (but not necessarily GUID-equivalent) <see cref="SystemOfSystems">SOSs</see></summary>
   Private ReadOnly _soss As New HashSet(Of SystemOfSystems)(10)

   '''<summary>Basic constructor; initializes <see cref="_soss" /> with the main SOS.</summary>
   Public Sub New(ByVal mainSOS As SystemOfSystems)
      ' The set is seeded with mainSOS itself, and that
      ' entry is what MainSOS returns.
      _soss.Add(mainSOS)
   End Sub

End Class 'MultiSameSOSExtractor
