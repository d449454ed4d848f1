Imports System.Linq
Imports Common.Entities
Imports Common.Identified
Imports Common.Exceptions
Imports Common.Serialization
Imports Common.Logging
Imports Common.Util
Imports Common.Databinding

''' <summary>
''' A system of systems <see cref="Function">Function</see>.
''' </summary>
<TypeNameAttribute("system of systems function")>
Public Class SOSFunction
    Inherits [Function]
    Implements ISOSEntity

#Region "Fields & Auto-Properties"

    ''' <summary>
    ''' The <c>SystemOfSystems</c> containing <c>Me</c>
    ''' </summary>
    Protected WithEvents mySOS As SystemOfSystems

#End Region

#Region "Properties"

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of SOSFunction)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' The owning SOS itself supplies the timeframe, so this is Nothing before the SOS is set
    ''' and after Detach.
    ''' </summary>
    Public Overrides ReadOnly Property TimeframeProvider As ITimeframeProvider
        Get
            Return mySOS
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Adds an error of category <c>LogCategories.Error</c> to the <paramref name="errLog"/>
    ''' stating that <c>Me</c> must have at least one defined and selected <see cref="FunctionMeasure">FunctionMeasure</see>.
    ''' Returns the <paramref name="errLog"/>.  If no <paramref name="errLog"/> is given (or it is <c>Nothing</c>),
    ''' creates a default one (as if <c>Log.CreateDefaultLog</c> were called with no parameters).
    ''' </summary>
    Public Overridable Function CheckHasFunctionMeasures(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The message includes the SOS's type and ID, so mySOS must be set; after Detach this
        ' call throws a NullReferenceException.
        errLog.AddEntry(LogCategories.Error,
                        FirstCharUpper(GetTypeAndIDString()) & " of " & mySOS.GetTypeAndIDString() &
                        " must have at least 1 performance or reliability measure defined and selected.", Nothing)
        Return errLog
    End Function

    ''' <summary>
    ''' Tests for errors that prevent the <c>SOSFunction</c> from being evaluated.
    ''' Records to <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <returns>The <paramref name="errLog"/>, possibly expanded.</returns>
    ''' <param name="errLog">The <see cref="Log">Log</see> to write to.  
    ''' If none given (or Nothing), creates a default one as if you called without parameters.</param>
    ''' <remarks><list type="bullet">
    ''' <item>Calls <see cref="VerifyBasicUsability(Log)">VerifyBasicUsability(Log)</see>.</item>
    ''' <item>Calls <see cref="CheckHasFunctionMeasures(Log)">CheckHasFunctionMeasures(Log)</see>.</item></list></remarks>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' errLog is replaced by the base result. A log the base creates when the caller passed
        ' Nothing is the one extended next and returned.
        errLog = MyBase.VerifyUsability(errLog)
        CheckHasFunctionMeasures(errLog)
        Return errLog
    End Function

#Region "Evaluation Methods"

    Public Overridable Sub Evaluate(config As SOSUpgradeConfiguration)
    End Sub

#End Region

#Region "Cloning & Detaching"
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        Dim foundMods As New UIDKeyedCollection(Of ModelFunction)
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        Return errLog
    End Function

    Public Overrides Sub ClearAllData()
    End Sub

    Public Overloads Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' The copy stays in this function's SOS through the constructor at the end of this
        ' class.
        Return New SOSFunction(Me, copyUID)
    End Function


    ''' <summary>
    ''' No check is made that forSOS relates to the current SOS.
    ''' </summary>
    Public Overridable Overloads Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
        Return New SOSFunction(Me, forSOS, copyUID)
    End Function

    Public Overrides Sub Detach()
        ' Clears the SOS link, which also makes TimeframeProvider return Nothing.
        mySOS = Nothing
        MyBase.Detach()
    End Sub

#End Region

#Region "Equality Members"

    ''' <summary>
    ''' Tests for equality between <c>Me</c> and <paramref name="other"/> based on the value of
    ''' <c>GetHashCode()</c>, provided that they have the same reference type.
    ''' </summary>
    ''' <param name="other">The <c>SOSFunction</c> to compare with.</param>
    ''' <returns><c>True</c> only when:
    ''' <list type="bullet">
    ''' <item><paramref name="other"/> and <c>Me</c> have the same reference, or</item>
    ''' <item><paramref name="other"/> is a <c>SOSFunction</c> of the same reference type as
    ''' <c>Me</c> and is equal to <c>Me</c>, based on</item>
    ''' <item><see cref="operator ==(SOSFunction, SOSFunction)">operator ==</see>.</item></list>
    ''' </returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim tObj As SOSFunction = TryCast(obj, SOSFunction)
        If tObj Is Nothing Then Return False
        ' Resolves to the SOSFunction operator below, which compares only the Function state.
        Return Me = tObj
    End Function

    Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' Unlike the other SOS classes, the base comparison runs before the type check. The
        ' result is the same, because both must pass.
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim asSOSFunc As SOSFunction = TryCast(other, SOSFunction)
        If asSOSFunc Is Nothing Then Return False
        Return True
    End Function

    Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        ' Same order as Equals(IEntity, GUIDMapManager): base comparison first, then the type
        ' check.
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim asSOSFunc As SOSFunction = TryCast(other, SOSFunction)
        If asSOSFunc Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Tests (almost) every value of <paramref name="o1"/> and <paramref name="o2"/> for equality,
    ''' safely handling the case of one or both being <c>Nothing</c>. This ignores the parent
    ''' and dependencies for each. Does not test the <c>UID</c> or <c>GUID</c>.
    ''' </summary>
    ''' <param name="o1">The first <c>SOSFunction</c> to test.</param>
    ''' <param name="o2">The other <c>SOSFunction</c> to test.</param>
    ''' <returns><c>True</c> if each of the following are the same (with details following
    ''' when the types match) and <c>False</c> otherwise:
    ''' <list type="bullet">
    ''' <item>The object references;</item>
    ''' <item>(Ignoring for both):<list type="bullet">
    ''' <item>The <c>System</c> in which they apply</item>
    ''' <item>The <c>GUID</c>s.</item></list></item>
    ''' <item>For <c>SOSFunction</c>s of the same <c>Type</c>:<list type="bullet">
    ''' <item><c>Name</c></item>
    ''' <item><c>Description</c></item>
    ''' <item>All core function measure attributes (like <c>Baseline</c>, etc.) Ignores parent.</item>
    ''' <item>All <c>PerformanceMeasure</c>s,
    ''' <c>ReliabilityMeasure</c>, and <c>Option</c>s using:<list type="bullet">
    ''' <item><c>operator ==(PerformanceMeasure, PerformanceMeasure)</c> for
    ''' <c>PerformanceMeasure</c>s.</item>
    ''' <item><c>operator ==(ReliabilityMeasure, ReliabilityMeasure)</c> for
    ''' <c>ReliabilityMeasure</c>s.</item>
    ''' <item><c>operator ==(Option, Option)</c> for <c>Option</c>s.</item></list>
    ''' </item></list></item></list></returns>
    ''' <remarks>Ignores each <c>SOSFunction</c>'s <c>SystemOfSystems</c>, <c>GUID</c>, <c>UID</c>,
    ''' <c>Upgrades</c>, and <c>Dependencies</c>.</remarks>
    Overloads Shared Operator =(o1 As SOSFunction, o2 As SOSFunction) As Boolean
        ' The reference test also returns True when both are Nothing. All other cases are
        ' decided by the Function operator, so the SOS link is never compared.
        If o1 Is o2 Then Return True
        If Not (CType(o1, [Function]) = CType(o2, [Function])) Then Return False
        Return True
    End Operator

    ''' <summary>
    ''' Returns <c>True</c> if <c>Not(<paramref name="o1"/> = <paramref name="o2"/>)</c> and
    ''' <c>False</c> otherwise.
    ''' </summary>
    ''' <returns><c>True</c> if each of the following are the same (with details following
    ''' when the types match) and <c>False</c> otherwise:
    ''' <list type="bullet">
    ''' <item>The object references;</item>
    ''' <item>(Ignoring for both):<list type="bullet">
    ''' <item>The <c>System</c> in which they apply</item>
    ''' <item>The <c>GUID</c>s.</item></list></item>
    ''' <item>For <c>SystemFunction</c>s of the same <c>Type</c>:<list type="bullet">
    ''' <item><c>Name</c>.</item>
    ''' <item><c>Description</c></item>
    ''' <item>All <c>PerformanceMeasure</c>s and <c>ReliabilityMeasure</c>s using:<list type="bullet">
    ''' <item><c>operator ==(PerformanceMeasure, PerformanceMeasure)</c> for
    ''' <c>PerformanceMeasure</c>s.</item>
    ''' <item><c>operator ==(ReliabilityMeasure, ReliabilityMeasure)</c> for
    ''' <c>ReliabilityMeasure</c>s.</item></list>
    ''' </item></list></item></list></returns>
    Overloads Shared Operator <>(o1 As SOSFunction, o2 As SOSFunction) As Boolean
        ' Defined through = so the two operators cannot disagree.
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                                        forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' No SOS-specific data is written. The archive content is whatever the base Function
        ' writes.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                                          forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' Reads only what the base wrote. mySOS comes from the constructor, not from the
        ' archive.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        Return errLog
    End Function

#End Region

#End Region

#Region "Construction & Cloning"

    ''' <summary>
    ''' Makes a system of systems function with a default name to reside in the <paramref name="sos">system
    ''' of systems</paramref>. Its 
    ''' <c>Baseline</c> is assumed to be 0 and <c>MOPUnits</c> are unspecified.
    ''' </summary>
    Public Sub New(sos As SystemOfSystems)
        ' Empty name, baseline 0.0 and empty MOP units.
        Me.New(sos, String.Empty)
    End Sub

    ''' <summary>
    ''' Makes a new system of systems function with the given <paramref name="name"/> to reside in the 
    ''' <paramref name="sos">system of systems</paramref>. Its 
    ''' <c>Baseline</c> is set to the given <paramref name="baseline"/> and <c>MOPUnits</c> are 
    ''' set to the given <paramref name="mopUnits"/>.
    ''' </summary>
    Public Sub New(sos As SystemOfSystems,
                   name As String, Optional baseline As Double = 0.0, Optional mopUnits As String = "")
        ' The SOS is passed to the base constructor as well as kept in mySOS, which is set
        ' only after the base constructor returns.
        MyBase.New(sos, name, baseline, mopUnits)
        mySOS = sos
    End Sub

    ''' <summary>
    ''' Makes a copy of <paramref name="copy"/>. Sets its <c>UID</c> to match <paramref name="copy"/> if
    ''' <paramref name="copyUID"/> is <c>True</c> and generates a new one if <paramref name="copyUID"/> is
    ''' <c>False</c>. Sets its parent to <paramref name="forSOS"/> (no check is made to ensure that the
    ''' two <c>SystemOfSystems</c> are identical).
    ''' </summary>
    Public Sub New(copy As SOSFunction, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
        ' forSOS is taken as given. The copy's own SOS is not consulted.
        mySOS = forSOS
    End Sub

    ''' <summary>
    ''' Makes a copy of <paramref name="copy"/>. Sets its <c>UID</c> to match <paramref name="copy"/> if
    ''' <paramref name="copyUID"/> is <c>True</c> and generates a new one if <paramref name="copyUID"/> is
    ''' <c>False</c>. Both have the same <c>SystemOfSystems</c> parent.
    ''' </summary>
    Public Sub New(copy As SOSFunction, Optional copyUID As Boolean = False)
        ' Uses the copy's current SOS. A detached copy gives a function with no SOS.
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub

#End Region

End Class
