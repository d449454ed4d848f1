Imports System.Linq
Imports TMO.Numeric
Imports Common.Util
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
''' <summary>
''' A system of systems <see cref="FitnessAssessor">FitnessAssessor</see>.
''' </summary>
<TypeNameAttribute("system of systems fitness assessor")>
Public MustInherit Class SOSFitnessAssessor
    Inherits FitnessAssessor
    Implements ISOSEntity

#Region "Fields & Auto-Properties"

    ''' <summary>
    ''' The <c>SystemOfSystems</c> containing <c>Me</c>
    ''' </summary>
    Protected WithEvents mySOS As SystemOfSystems

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    Public Overloads MustOverride Function Clone(forSOS As SystemOfSystems,
                                       Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone

#End Region

#Region "Methods"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of SOSFitnessAssessor)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' After this, SystemOfSystems returns Nothing. The SOS link is cleared before the base
    ''' detach runs.
    ''' </summary>
    Public Overrides Sub Detach()
        mySOS = Nothing
        MyBase.Detach()
    End Sub

#Region "Equality Members"

    ''' <summary>
    ''' Only the FitnessAssessor state is compared, so the owning SOS does not affect equality.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim tObj As SOSFitnessAssessor = TryCast(obj, SOSFitnessAssessor)
        If tObj Is Nothing Then Return False
        ' The casts select the FitnessAssessor equality operator.
        Return CType(Me, FitnessAssessor) = CType(tObj, FitnessAssessor)
    End Function

    ''' <summary>
    ''' The type check comes before the base comparison, so only SOS fitness assessors can
    ''' match.
    ''' </summary>
    Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim asSOSAssessor As SOSFitnessAssessor = TryCast(other, SOSFitnessAssessor)
        If asSOSAssessor Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        Return True
    End Function

    Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim asSOSAssessor As SOSFitnessAssessor = TryCast(other, SOSFitnessAssessor)
        If asSOSAssessor Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Return True
    End Function
#End Region

#End Region

#Region "Construction & Cloning"

    ''' <summary>
    ''' Makes a new system of systems fitness assessor with a default <c>Name</c> for use
    ''' within the <paramref name="forSOS"/> system of systems.
    ''' </summary>
    Protected Sub New(forSOS As SystemOfSystems)
        ' Defaults to an empty name and no normalizer. Handling of a Nothing normalizer is
        ' left to the base constructor.
        Me.New(forSOS, String.Empty, Nothing)
    End Sub

    ''' <summary>
    ''' Makes a new system of systems fitness assessor with a default <c>Name</c> for use
    ''' within the <paramref name="forSOS"/> system of systems, specifying the 
    ''' normalizer to use.
    ''' </summary>
    Protected Sub New(forSOS As SystemOfSystems, norm As Normalizer)
        Me.New(forSOS, String.Empty, norm)
    End Sub

    ''' <summary>
    ''' Makes a new system of systems fitness assessor with the given <paramref name="name"/>
    ''' for use in the <paramref name="forSOS"/> system of systems, optionally specifying the normalizer to use.
    ''' </summary>
    Protected Sub New(forSOS As SystemOfSystems, name As String, Optional norm As Normalizer = Nothing)
        ' mySOS is still Nothing while the base constructor runs.
        MyBase.New(name, norm)
        mySOS = forSOS
    End Sub

    ''' <summary>
    ''' Makes a copy of <paramref name="copy"/> into the system of systems <paramref name="forSOS"/>,
    ''' optionally copying its UID as well.
    ''' </summary>
    Public Sub New(copy As ModelFitnessAssessor, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        ' Copies base state from a ModelFitnessAssessor into forSOS. The UID is copied by
        ' default here.
        MyBase.New(copy, copyUID)
        mySOS = forSOS
    End Sub

    ''' <summary>
    ''' Makes a copy of <paramref name="copy"/> into the system of systems <paramref name="forSOS"/>,
    ''' optionally copying its UID as well.
    ''' </summary>
    Protected Sub New(copy As SOSFitnessAssessor, forSOS As SystemOfSystems,
                      Optional copyUID As Boolean = True)
        ' The UID is copied by default, as in the ModelFitnessAssessor overload.
        MyBase.New(copy, copyUID)
        mySOS = forSOS
    End Sub

    ''' <summary>
    ''' Makes an identical copy of <paramref name="copy"/>, optionally copying its UID as well.
    ''' </summary>
    ''' <param name="copyUID">When <c>True</c> copies the UID from <paramref name="copy"/>, 
    ''' otherwise, generates a unique UID.</param>
    Protected Sub New(copy As SOSFitnessAssessor, Optional copyUID As Boolean = False)
        ' Keeps the copy's SOS. The default here is a new UID.
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region

End Class
