Imports Common.Entities
Imports Common.Identified
Imports Common.Logging

''' <summary>
'''   Marks a class as an entity that belongs to a solution in the application (members of solutions opened in the
'''   application are instances of these entities).
''' </summary>
''' <remarks>
'''   All concrete subclasses should support cloning into another solution in the application.
''' </remarks>
Public MustInherit Class SOSEntity : Inherits Entity : Implements ISOSEntity

   ''' <inheritdoc />
   Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
      Get
         ' Nothing after Detach, or when the constructor was given Nothing.
         Return mySOS
      End Get
   End Property

   ''' <inheritdoc cref="ISOSEntity.SystemOfSystems" />
   <DebuggerBrowsable(DebuggerBrowsableState.Never)>
   Protected WithEvents mySOS As SystemOfSystems

#Region "Abstract methods"

   ''' <summary>
   '''   Creates a new SOS entity with unique identifier(s), with its contents equal to this entity's (if copyUID is 
   '''   <c>True</c>, the unique identifiers of the copy are equal to those of this entity).
   ''' </summary>
   ''' <param name="forSOS">The system of systems in which this clone is to reside.</param>
   ''' <param name="copyUID">
   '''   Whether to copy the unique identifier(s) to the copy (<c>True</c>) or whether the copy gets new, unique 
   '''   identifiers (<c>False</c>, default).
   ''' </param>
   ''' <returns>
   '''   An entity whose contents are equal to this one's, and if <paramref name="copyUID" /> is true its unique 
   '''   identifier(s) will be equal to this entity's.  In other words, if additional properties are added that are not 
   '''   represented by the <see cref="Entity" /> class, it's the implementing class's responsibility to copy those 
   '''   properties to the new entity.
   ''' </returns>
   ''' <remarks>
   '''   It's recommended that this method be implemented by having the public method call a protected constructor.  For 
   '''   example:
   '''   <code>
   '''     Public Overrides Function Clone(forSOS As SystemOfSystems, copyUID As Boolean) As ISOSEntity
   '''        Return New DerivedEntity(Me, forSOS, copyUID)
   '''     End Function
   '''     
   '''     Sub New(copy As DerivedEntity, forSOS As SystemOfSystems, copyUID As Boolean)
   '''         MyBase.New(copy, forSOS, copyUID)
   '''         ...code to copy DerivedEntity fields...
   '''     End Sub
   ''' </code>
   '''   Concrete classes that are subclasses of a derived entity and need to implement this method should consider 
   '''   providing a protected method which takes as additional parameters the system of systems, copy unique identifier, 
   '''   and instance of its superclass from which it is to initialize itself.  For example,
   '''   <code>
   '''     Public Overrides Function Clone(forSOS As SystemOfSystems, copyUID As Boolean) As ISOSEntity
   '''        Return New SubDerivedEntity(Me, forSOS, copyUID)
   '''     End Function
   '''
   '''     Protected Sub New(copy As SubDerivedEntity, forSOS As SystemOfSystems, copyUID As Boolean, 
   '''                       superCopy As DerivedEntity)
   '''        MyBase.New(superCopy, forSOS, copyUID)
   '''        ...Code to copy SubDerivedEntity fields...
   '''     End Sub
   ''' </code>
   ''' </remarks>
   Public MustOverride Overloads Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) _
      As ISOSEntity Implements ISOSEntity.Clone

#End Region 'Abstract methods

#Region "Construction"

   ''' <summary>
   '''   Main constructor.
   ''' </summary>
   ''' <param name="forSOS">This entity will reside within the given system of systems.</param>
   Public Sub New(ByVal forSOS As SystemOfSystems)
      ' Chains to the named constructor, so the name starts as an empty string.
      Me.New(forSOS, String.Empty)
   End Sub

   ''' <summary>
   '''   Alternate constructor; used primarily by subclass constructors, to set the name without causing an additional
   '''   memory allocation needed to set the name in the assignment to <see cref="Entity.Name" />.
   ''' </summary>
   ''' <param name="forSOS">This entity will reside within the given system of systems.</param>
   ''' <param name="name">The name of this entity.</param>
   Public Sub New(ByVal forSOS As SystemOfSystems, ByVal name As String)
      MyBase.New(name, True, True)
      ' mySOS is WithEvents, so assigning it here attaches any subclass handlers declared with
      ' "Handles mySOS.…" to this system of systems.
      Me.mySOS = forSOS
   End Sub

   ''' <summary>
   '''   Copy constructor: intended primarily for use by public clone methods
   ''' </summary>
   ''' <param name="copy">The entity to copy.</param>
   ''' <param name="copyUID">
   '''   Whether or not to copy the unique identifier of the passed-in <paramref name="copy" /> to this
   '''   entity.
   ''' </param>
   ''' <remarks>
   '''   This constructor simply copies the Name from the original entity.
   ''' </remarks>
   Public Sub New(ByVal copy As SOSEntity, Optional ByVal copyUID As Boolean = False)
      ' Passes copyUID explicitly, so the True default of the three-argument overload never
      ' applies here. A copy made this way stays in the same system of systems as the original.
      Me.New(copy, copy.mySOS, copyUID)
   End Sub

   ''' <summary>
   '''   Copy constructor: intended primarily for use by public clone methods
   ''' </summary>
   ''' <param name="copy">The entity to copy.</param>
   ''' <param name="forSOS">The system of systems to which the copy will belong.</param>
   ''' <param name="copyUID">
   '''   Whether or not to copy the unique identifier of the passed-in <paramref name="copy" /> to this
   '''   entity.
   ''' </param>
   ''' <remarks>
   '''   This constructor simply copies the Name from the original entity.
   ''' </remarks>
   Public Sub New(ByVal copy As SOSEntity, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
      ' The base class copies the name and, when copyUID is True, the unique identifier. Subclass
      ' fields are the subclass constructor's job.
      MyBase.New(copy, copyUID)
      ' Assigned after the base copy so the copy joins forSOS, not the original's system of
      ' systems. This also hooks the WithEvents handlers to forSOS.
      Me.mySOS = forSOS
   End Sub

#End Region 'Construction

   ''' <summary>
   '''   Return the name of this entity.
   ''' </summary>
   Public Overrides ReadOnly Property TypeName As String
      Get
         ' The type name comes from the type's "Name" attribute, not from this entity's Name
         ' property.
         Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
      End Get
   End Property

   ''' <inheritdoc />
   ''' <remarks>
   '''   This method removes references to <see cref="mySOS">the system of systems this entity belongs to</see>, allowing
   '''   it to be garbage collected if gone out of scope.  It is the implementing classes responsibility to remove any
   '''   added references through handled events, etc. once implementers wish to release references to the implementing
   '''   instance. A typical implementation should call MyBase.Detach() after clearing references in their local copies.
   ''' </remarks>
   Public Overrides Sub Detach()

      ' Clearing the WithEvents field also unhooks every Handles-based handler on the old system
      ' of systems. That stops it from keeping this entity alive through its events.
      mySOS = Nothing

      ' Runs last so base detach logic sees this entity already cut off from its system of
      ' systems.
      MyBase.Detach()
   End Sub

End Class 'SOSEntity
