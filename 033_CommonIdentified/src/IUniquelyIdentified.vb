''' <summary>
''' A base class that defines a GUID property.  This 
''' class also defines implementation methods for Equals and GetHashCode.
''' This was done so that UniquelyIdentified could be used as a generic
''' interface and conditiona compilation of DEBUG and non-DEBUG code could
''' be done to support the use of Undo'ing relationship tree objects while
''' keeping the code compiled in the release version: clean.
''' </summary>
Public Interface IUniquelyIdentified
    ''' <summary>
    ''' Gets the unique identifier for this object.  No more than one non-null
    ''' UniquelyIdentified extending object should have the same GUID in an appdomain.
    ''' </summary>
    ReadOnly Property [GUID]() As Guid

    ''' <summary>
    ''' Gets the hash code used for GUID comparisons of this object.
    ''' </summary>
    ''' <returns>The hash code used for GUID comparisons.</returns>
    Function GUIDHashCode() As Integer

    ''' <summary>
    ''' Compares the UIDs.
    ''' </summary>
    ''' <param name="other">The other object.</param>
    ''' <returns>True if the guid and the hashcodes of the object are the same.
    ''' </returns>
    Function [GUIDEquals](ByVal other As IUniquelyIdentified) As Boolean

    ''' <summary>
    ''' Checks two objects to see if they are equal.  It checks if the classes
    ''' are not equal and does not cause sub-trees queries.  This is so
    ''' that properties added will not cause problems with the equals method.
    ''' </summary>
    ''' <param name="other">The other object to check for equality.</param>
    ''' <returns>True iff the non-UID properties are the same.</returns>
    Shadows Function [NonGUIDEquals](ByVal other As IUniquelyIdentified) As _
     Boolean

    ''' <summary>
    ''' This method resets the GUID to the given GUID.  It returns the previous
    ''' GUID so that it may be saved for later operations.  The intended point
    ''' of this method is so that an elec file may be imported and avoid ID
    ''' conflicts.
    ''' </summary>
    ''' <param name="g">A string that contains the Guid.ToString() of the new
    ''' uid -- to reset to a random valid one, use <c>Guid.NewGuid.ToString()</c>
    ''' </param>
    ''' <returns>The UID previously assigned to the element.</returns>
    ''' <remarks>While supported, it is likely a disfactor to change to a previously
    ''' used UID!  Use <c>ResetUID()</c> method and the returned <c>Guid</c>.</remarks>
    Function ResetUID(ByVal g As String) As Guid

    ''' <summary>
    ''' This method resets the GUID to the given GUID.  It returns the previous
    ''' GUID so that it may be saved for later operations.  The intended point
    ''' of this method is so that an elec file may be imported and avoid ID
    ''' conflicts.
    ''' </summary>
    ''' <param name="toOther">The other object whose <c>UID</c> property should
    ''' be used for this object.</param>
    ''' <returns>The UID previously assigned to the element.</returns>
    Function ResetUID(ByVal toOther As Guid) As Guid

    ''' <summary>
    ''' This method resets the GUID to a new GUID.  It returns the previous
    ''' GUID so that it may be saved for later operations.
    ''' </summary>
    ''' <returns>The UID previously assigned to the element.</returns>
    Function ResetUID() As Guid

    ''' <summary>
    ''' A Class for comparing two relationship tree items by only comparing
    ''' their GUIDs.
    ''' </summary>
    ''' <typeparam name="T">The type being compared.</typeparam>
    Class GUIDOnlyComparer(Of T As IUniquelyIdentified)
        Implements IEqualityComparer(Of T)
        ''' <summary>
        ''' An instance of the GUIDOnlyComparer.
        ''' </summary>
        Public Shared ReadOnly INSTANCE As New GUIDOnlyComparer(Of T)()
        Public Overloads Function Equals(ByVal x As T, ByVal y As T) As _
     Boolean Implements System.Collections.Generic.IEqualityComparer(Of T).Equals
            ' x must not be Nothing. Handling of a null y is left to GUIDEquals.
            Return x.GUIDEquals(y)
        End Function

        Public Overloads Function GetHashCode(ByVal obj As T) As _
         Integer Implements System.Collections.Generic.IEqualityComparer(Of T).GetHashCode
            ' This stays consistent with Equals only if implementations give equal GUIDHashCode
            ' values to any two objects GUIDEquals calls equal. Otherwise hash-based collections
            ' miss matches.
            Return obj.GUIDHashCode
        End Function

    End Class

    ''' <summary>
    ''' A Class for comparing two relationship tree items.
    ''' </summary>
    ''' <typeparam name="T">The type being compared.</typeparam>
    Class NonGUIDComparer(Of T As IUniquelyIdentified)
        Implements IEqualityComparer(Of T)
        ''' <summary>
        ''' An instance of the NonGUIDComparer.
        ''' </summary>
        Public Shared ReadOnly INSTANCE As New NonGUIDComparer(Of T)()
        Public Overloads Function Equals(ByVal x As T, ByVal y As T) As _
     Boolean Implements System.Collections.Generic.IEqualityComparer(Of T).Equals
            ' x must not be Nothing. Handling of a null y is left to NonGUIDEquals.
            Return x.NonGUIDEquals(y)
        End Function

        Public Overloads Function GetHashCode(ByVal obj As T) As _
         Integer Implements System.Collections.Generic.IEqualityComparer(Of T).GetHashCode
            ' The hash comes from the object's own GetHashCode. Implementations must return equal
            ' hash codes for objects NonGUIDEquals treats as equal, or a HashSet or Dictionary
            ' using this comparer will not find them.
            Return obj.GetHashCode
        End Function

    End Class

End Interface
