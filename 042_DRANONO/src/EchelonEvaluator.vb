Imports Common
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Evaluates force constraint data for a specific echelon.
''' </summary>
<TypeNameAttribute("echelon evaluator")>
Public MustInherit Class EchelonEvaluator
   Inherits Evaluator
   Implements IEchelonEntity

   ''' <summary>
   ''' Declared WithEvents so subclasses can handle echelon and system-of-systems events. Setting
   ''' these to Nothing removes those handlers.
   ''' </summary>
   Protected WithEvents myEchelon As Echelon
   Protected WithEvents mySOS As SystemOfSystems

   ''' <see cref="Entity.Clone(Boolean)"/>
   Public MustOverride Overloads Function Clone(forEch As Echelon, Optional copyUID As Boolean = False) As IEchelonEntity Implements IEchelonEntity.Clone

   ''' <summary>
   ''' The <see cref="Echelon">echelon</see> for which this
   ''' <see cref="EchelonEvaluator">echelon evaluator</see> is valid.
   ''' </summary>
   Public ReadOnly Property Echelon As Echelon Implements IEchelonEntity.Echelon
      Get
         ' Nothing after Detach.
         Return myEchelon
      End Get
   End Property

   ''' <summary>
   ''' The system-of-systems this constraint evaluator's echelon is a part of.
   ''' </summary>
   Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IEchelonEntity.SystemOfSystems
      Get
         Return mySOS
      End Get
   End Property

   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Of EchelonEvaluator)(Me, "Name")
      End Get
   End Property

   ''' <see cref="Entity.Detach"/>
   Public Overrides Sub Detach()
      ' Cleared before the base Detach, which also unhooks their WithEvents handlers.
      mySOS = Nothing
      myEchelon = Nothing
      MyBase.Detach()
   End Sub

   ''' <summary>
   ''' The reference check comes first. TryCast limits equality to echelon evaluators.
   ''' </summary>
   Public Overrides Function Equals(obj As Object) As Boolean
      If (obj Is Me) Then Return True
      Dim c As EchelonEvaluator = TryCast(obj, EchelonEvaluator)
      Return Not c Is Nothing AndAlso Me = c
   End Function

   ''' <see cref="Entity.Equals(IEntity, GUIDMapManager)"/>
   Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If (other Is Me) Then Return True
      Dim c As EchelonEvaluator = TryCast(other, EchelonEvaluator)
      ' The type test comes before the base comparison.
      Return Not c Is Nothing AndAlso MyBase.Equals(other, idMap)
   End Function

   ''' <see cref="IUniquelyIdentifed.NonGUIDEquals(IUniquelyIdentifed)"/>
   Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If (other Is Me) Then Return True
      Dim c As EchelonEvaluator = TryCast(other, EchelonEvaluator)
      Return Not c Is Nothing AndAlso MyBase.NonGUIDEquals(other)
   End Function

   ''' <summary>
   ''' Default ctor
   ''' </summary>
   ''' <param name="forEch">The <see cref="Echelon">echelon</see> for which this
   ''' <see cref="EchelonEvaluator">echelon evaluator</see> is valid.</param>
   Protected Sub New(forEch As Echelon)
      ' Starts with an empty name.
      Me.New(forEch, String.Empty)
   End Sub

   ''' <summary>
   ''' Alternative ctor
   ''' </summary>
   ''' <param name="forEch">The <see cref="Echelon">echelon</see> for which this
   ''' <see cref="EchelonEvaluator">echelon evaluator</see> is valid.</param>
   ''' <param name="name">The name for this constraint evaluator.</param>
   Protected Sub New(forEch As Echelon, name As String)
      MyBase.New(name)
      ' forEch must not be Nothing, because its SystemOfSystems is read on the next line.
      Me.myEchelon = forEch
      ' The system of systems is always taken from the echelon and never passed in separately.
      Me.mySOS = myEchelon.SystemOfSystems
   End Sub

   ''' <summary>
   ''' Copy ctor.
   ''' </summary>
   ''' <param name="copy">The thing being copied.</param>
   ''' <param name="forEch">The <see cref="Echelon.Clone">clone of the</see>
   '''   <see cref="EchelonConstraint.[Echelon]">echelon</see> for which the cloned 
   '''   <paramref name="copy">constraint</paramref> is being created.</param>
   ''' <param name="copyUID">Flag indicating whether the new constraint should have the same UID as the one being copied.</param>
   Protected Sub New(copy As EchelonEvaluator, forEch As Echelon, Optional copyUID As Boolean = True)
      MyBase.New(copy, copyUID)
      ' The target echelon must not be Nothing. The system of systems comes from that echelon, not
      ' from the copy.
      Me.myEchelon = forEch
      Me.mySOS = myEchelon.SystemOfSystems
   End Sub

   Protected Sub New(copy As EchelonEvaluator, Optional copyUID As Boolean = False)
      ' Keeps the original's echelon, and by default gets a new UID.
      Me.New(copy, copy.myEchelon, copyUID)
   End Sub

End Class
