Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Util

''' <summary>
''' A fitness assessor that assess the fitness of all model assignments for particular echelon.  This is how the fitness of a particular 
''' force design is assessed.
''' </summary>
Public MustInherit Class EchelonFitnessAssessor
   Inherits FitnessAssessor
   Implements IEchelonEntity

   ''' <summary>
   ''' Declared WithEvents for subclass handlers. Clearing them in Detach removes those handlers.
   ''' </summary>
   Protected WithEvents myEchelon As Echelon
   Protected WithEvents mySOS As SystemOfSystems

   ''' <see cref="Entity.Clone(Boolean)"/>
   Public MustOverride Overloads Function Clone(forEch As Echelon, Optional copyUID As Boolean = False) As IEchelonEntity Implements IEchelonEntity.Clone

   ''' <summary>
   ''' Evaluates the specified force configuration and returns the fitness of the configuration.
   ''' </summary>
   ''' <returns>The fitness score of the given configuration.  The closer this number is to 1.0 the better.</returns>
   Public MustOverride Overloads Function AssessFitness(echConfig As EchelonResponseSet) As Double

   ''' <summary>
   ''' The <see cref="Echelon">echelon</see> for which this
   ''' <see cref="EchelonFitnessAssessor">echelon fitness assessor</see> is valid.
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

   ''' <see cref="Entity.Detach"/>
   Public Overrides Sub Detach()
      ' Cleared before the base Detach.
      mySOS = Nothing
      myEchelon = Nothing
      MyBase.Detach()
   End Sub

   ''' <summary>
   ''' The reference check comes first. TryCast limits equality to echelon fitness assessors.
   ''' </summary>
   Public Overrides Function Equals(obj As Object) As Boolean
      If (obj Is Me) Then Return True
      Dim c As EchelonFitnessAssessor = TryCast(obj, EchelonFitnessAssessor)
      Return Not c Is Nothing AndAlso Me = c
   End Function

   ''' <see cref="Entity.Equals(IEntity, GUIDMapManager)"/>
   Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If (other Is Me) Then Return True
      Dim c As EchelonFitnessAssessor = TryCast(other, EchelonFitnessAssessor)
      ' The type test comes before the base comparison.
      Return Not c Is Nothing AndAlso MyBase.Equals(other, idMap)
   End Function

   ''' <see cref="IUniquelyIdentifed.NonGUIDEquals(IUniquelyIdentifed)"/>
   Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If (other Is Me) Then Return True
      Dim c As EchelonFitnessAssessor = TryCast(other, EchelonFitnessAssessor)
      Return Not c Is Nothing AndAlso MyBase.NonGUIDEquals(other)
   End Function

   ''' <summary>
   ''' Default ctor
   ''' </summary>
   ''' <param name="forEchelon">The <see cref="Echelon.Clone">clone of the</see>
   '''   <see cref="EchelonFitnessAssessor.Echelon">echelon</see> for which this
   '''   <see cref="EchelonFitnessAssessor">echelon fitness assessor</see> is valid.</param>
   Protected Sub New(forEchelon As Echelon)
      ' Empty name and no normalizer.
      Me.New(forEchelon, String.Empty, Nothing)
   End Sub

   ''' <summary>
   ''' Alternative ctor
   ''' </summary>
   ''' <param name="forEchelon">The <see cref="Echelon.Clone">clone of the</see>
   '''   <see cref="EchelonFitnessAssessor.Echelon">echelon</see> for which this
   '''   <see cref="EchelonFitnessAssessor">echelon fitness assessor</see> is valid.</param>
   ''' <param name="norm">The normalizer for this fitness assessor.</param>
   Protected Sub New(forEchelon As Echelon, norm As Normalizer)
      ' Empty name with the given normalizer.
      Me.New(forEchelon, String.Empty, norm)
   End Sub

   ''' <summary>
   ''' Alternative ctor
   ''' </summary>
   ''' <param name="forEchelon">The <see cref="Echelon.Clone">clone of the</see>
   '''   <see cref="EchelonFitnessAssessor.Echelon">echelon</see> for which this
   '''   <see cref="EchelonFitnessAssessor">echelon fitness assessor</see> is valid.</param>
   ''' <param name="name">The name of this uniquely identified instance.</param>
   ''' <param name="norm">The normalizer for this fitness assessor.</param>
   Protected Sub New(forEchelon As Echelon, name As String, Optional norm As Normalizer = Nothing)
      MyBase.New(name, norm)
      ' The system of systems is always taken from the echelon.
      Me.myEchelon = forEchelon
      Me.mySOS = myEchelon.SystemOfSystems
   End Sub

   ''' <summary>
   ''' Copy ctor.
   ''' </summary>
   ''' <param name="copy">The thing being copied.</param>
   ''' <param name="forEchelon">The <see cref="Echelon.Clone">clone of the</see>
   '''   <see cref="EchelonFitnessAssessor.Echelon">echelon</see> for which this
   '''   <see cref="EchelonFitnessAssessor">echelon fitness assessor</see> is valid.</param>
   ''' <param name="copyUID">Flag indicating whether the new constraint should have the same UID as the one being copied.</param>
   Protected Sub New(copy As EchelonFitnessAssessor, forEchelon As Echelon, Optional copyUID As Boolean = True)
      MyBase.New(copy, copyUID)
      ' Only the echelon is replaced; the system of systems is the new echelon's.
      Me.myEchelon = forEchelon
      Me.mySOS = myEchelon.SystemOfSystems
   End Sub

   Protected Sub New(copy As EchelonFitnessAssessor, Optional copyUID As Boolean = False)
      ' Keeps the original's echelon, and by default gets a new UID.
      Me.New(copy, copy.myEchelon, copyUID)
   End Sub

End Class
