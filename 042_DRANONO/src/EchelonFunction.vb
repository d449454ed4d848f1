' Represents a mission function bound to one echelon and, through that echelon, to its system of
' systems. The constructors store the echelon and read the system of systems from it. The system
' of systems then serves as the timeframe provider, and both links stay in place until Detach
' clears them. Validation, reference resolution, clearing and serialization defer to [Function],
' and usability checking appends a measures check afterwards. Cloning either keeps the source
' echelon or rebinds the copy to a given one, and equality is decided by the [Function]-level
' comparison alone.
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Entities
Imports Common.Identified

''' <summary>
''' A mission function as performed within a specific echelon
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("echelon function")> _
Public Class EchelonFunction
    Inherits [Function]
    Implements IEchelonEntity

#Region "Members"

    ''' <summary>
    ''' Owning echelon, declared WithEvents so the Handles clauses below receive its model and
    ''' subechelon removal events; reassigning the field moves those subscriptions to the new
    ''' echelon.
    ''' </summary>
    Protected WithEvents myEchelon As Echelon

    ''' <summary>
    ''' Read from the echelon at construction rather than passed in, so it matches that echelon's
    ''' system of systems at that moment.
    ''' </summary>
    Protected WithEvents mySOS As SystemOfSystems

#End Region

    Public ReadOnly Property [Echelon] As Echelon Implements IEchelonEntity.Echelon
        Get
            Return myEchelon
        End Get
    End Property

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IEchelonEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property


    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property TimeframeProvider As ITimeframeProvider
        Get
            ' The system of systems supplies the time frames, so functions under the same system
            ' of systems share one timeframe provider.
            Return mySOS
        End Get
    End Property

    ''' <summary>
    ''' The message names both this function and its owning echelon, so myEchelon must still be set,
    ''' that is, not yet Detached, when this runs.
    ''' </summary>
    Public Overridable Function CheckHasFunctionMeasures(Optional errLog As Log = Nothing) As Log
        'verifies errLog is not nothing
        ValidateLog(errLog)

        errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString()) & " of " & myEchelon.GetTypeAndIDString() & " must have at least 1 performance or reliability measure defined and selected.")

        Return errLog
    End Function

    Public Overridable Sub Evaluate(config As SOSUpgradeConfiguration)
        'do nothing in this case
    End Sub

#Region "Verify"

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' Base checks run first and may create the log; reassigning errLog makes the measure check
        ' below write into the same log that is returned.
        errLog = MyBase.VerifyUsability(errLog)

        CheckHasFunctionMeasures(errLog)

        Return errLog
    End Function

#End Region

#Region "ID"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()


    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        Return errLog
    End Function

#End Region

#Region "Clear Data"

    Public Overrides Sub ClearAllData()
        MyBase.ClearAllData()


    End Sub

#End Region

#Region "Clone"

    ''' <summary>
    ''' Keeps the copy in the same echelon; copyUID defaults to False, so the clone gets a fresh
    ''' identity unless asked otherwise.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New EchelonFunction(Me, copyUID)
    End Function

    ''' <summary>
    ''' Reached through IEchelonEntity when structure is copied into another echelon; the clone
    ''' takes its system of systems from forEchelon.
    ''' </summary>
    Public Overridable Overloads Function Clone(forEchelon As Echelon, Optional copyUID As Boolean = False) As IEchelonEntity Implements IEchelonEntity.Clone
        Return New EchelonFunction(Me, forEchelon, copyUID)
    End Function

#End Region

#Region "Event Handler Registration"

    Private Sub AddModelListeners(m As Model)
    End Sub

    Private Sub AddAllModelListeners()
        For Each m As Model In myEchelon.OwnedModels
            AddModelListeners(m)
        Next
    End Sub

    Private Sub RemoveModelListeners(m As Model)
    End Sub

    Private Sub RemoveAllModelListeners()
        For Each m As Model In myEchelon.OwnedModels
            RemoveModelListeners(m)
        Next
    End Sub

    Private Sub AddSubechelonListeners(subEch As Echelon)
    End Sub

    Private Sub AddAllSubechelonListeners()
        For Each subEch As Echelon In myEchelon.Subechelons
            AddSubechelonListeners(subEch)
        Next
    End Sub

    Private Sub RemoveSubechelonListeners(subEch As Echelon)
    End Sub

    Private Sub RemoveAllSubechelonListeners()
        For Each subEch As Echelon In myEchelon.Subechelons
            RemoveSubechelonListeners(subEch)
        Next
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub myEchelon_RemovedRemovedModel(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Model)) Handles myEchelon.RemovedOwnedModel
    End Sub

    Private Sub myEchelon_RemovedRemovedSubechelon(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles myEchelon.RemovedSubechelon
    End Sub

#End Region

#Region "Detach"

    ''' <summary>
    ''' The fields are cleared before the base detach runs. Assigning Nothing to a WithEvents field
    ''' also drops its Handles subscriptions, so no further removal events arrive. Afterwards,
    ''' members that dereference myEchelon, such as CheckHasFunctionMeasures, fail.
    ''' </summary>
    Public Overrides Sub Detach()
        mySOS = Nothing
        myEchelon = Nothing

        MyBase.Detach()
    End Sub

#End Region

#Region "Equality"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        ' Anything that is not an EchelonFunction, including a plain [Function] and Nothing,
        ' compares unequal.
        Dim other = TryCast(obj, EchelonFunction)
        If other Is Nothing Then Return False

        Return Me = other
    End Function

    ''' <summary>
    ''' Requires the [Function]-level match under idMap and that other is also an EchelonFunction;
    ''' nothing echelon-specific is compared beyond the type.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        If Not MyBase.Equals(other, idMap) Then Return False

        Dim otherEchFunc = TryCast(other, EchelonFunction)
        If otherEchFunc Is Nothing Then Return False

        Return True
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim otherEchFunc = TryCast(other, EchelonFunction)
        If otherEchFunc Is Nothing Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Reference identity is tested first, which also makes two Nothing operands equal. Otherwise
    ''' the [Function] operator decides, so the echelon and system of systems links play no part.
    ''' </summary>
    Public Shared Operator =(o1 As EchelonFunction, o2 As EchelonFunction) As Boolean
        If o1 Is o2 Then Return True

        If Not CType(o1, [Function]) = CType(o2, [Function]) Then Return False

        Return True
    End Operator

    Public Shared Operator <>(o1 As EchelonFunction, o2 As EchelonFunction) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Adds no fields of its own; the echelon link is not archived and comes from the constructor
    ''' argument instead.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        Return errLog
    End Function

#End Region


#Region "Constructors"

    ''' <summary>
    ''' Creates an unnamed function with the base defaults for baseline and units.
    ''' </summary>
    Public Sub New(ech As Echelon)
        Me.New(ech, String.Empty)
    End Sub

    ''' <summary>
    ''' Creates a new EchelonFunction
    ''' </summary>
    ''' <param name="name">Mission function name</param>
    ''' <param name="ech">Owning Echelon</param>
    ''' <remarks></remarks>
    Public Sub New(ech As Echelon, name As String, Optional baseline As Double = 0, Optional mopUnits As String = "")
        ' The echelon is handed to [Function] as owner and then stored here; ech must not be
        ' Nothing because its SystemOfSystems is read immediately.
        MyBase.New(ech, name, baseline, mopUnits)
        myEchelon = ech
        mySOS = myEchelon.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The EchelonFunction to copy</param>
    ''' <remarks></remarks>
    Public Sub New(copy As EchelonFunction, forEch As Echelon, Optional copyUID As Boolean = True)
        ' Copies the base state into the target echelon and rebinds both links to it, so the copy
        ' never refers back to the source's echelon.
        MyBase.New(copy, forEch, copyUID)
        myEchelon = forEch
        mySOS = myEchelon.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The EchelonFunction to copy</param>
    ''' <remarks></remarks>
    Public Sub New(copy As EchelonFunction, Optional copyUID As Boolean = False)
        ' Reuses the source's echelon, so the copy sits beside the original. Note that copyUID
        ' defaults to False here but to True in the forEch overload.
        Me.New(copy, copy.myEchelon, copyUID)
    End Sub

#End Region

End Class
