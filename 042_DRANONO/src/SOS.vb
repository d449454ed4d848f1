#Region "Imports"

Imports System.ComponentModel
Imports RENDAVAN_Classes

Imports Common
Imports Common.Entities
Imports Common.Collections
Imports Common.Serialization
Imports Common.Databinding

Imports Common.Logging
Imports Common.Undoing
Imports Common.Events
Imports Common.Identified
Imports Common.Util

#End Region

''' <summary>
'''     Arguments for the event that the focused distribution value is changing.
''' </summary>
Public Class ChangedDistributionEventArgs : Inherits ModifiedValueWithUndoEventArgs(Of Double)

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the configuration.
    ''' </summary>
    ''' 
    ''' <value>
    ''' The configuration.
    ''' </value>
    ''' -------------------------------------------------------------------------------------------------
    Public ReadOnly Property Configuration() As Configuration

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the suboption to whose distribution this applies.
    ''' </summary>
    ''' 
    ''' <value>
    ''' The suboption.
    ''' </value>
    ''' -------------------------------------------------------------------------------------------------
    Public ReadOnly Property Suboption() As IIsPresentInSolution

    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="c"></param>
    ''' <param name="oldVal"></param>
    ''' <param name="newVal"></param>
    ''' <param name="undoDesc"></param>
    Public Sub New(c As Configuration, o As IIsPresentInSolution, oldVal As Double, newVal As Double, Optional undoDesc As String = "")

        MyBase.New(oldVal, newVal, undoDesc)
        _Configuration = c
        _Suboption = o

    End Sub
    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="c"></param>
    ''' <param name="oldVal"></param>
    ''' <param name="newVal"></param>
    ''' <param name="undos"></param>
    Public Sub New(c As Configuration, o As IIsPresentInSolution, oldVal As Double, newVal As Double, undos As IUndoPack)

        MyBase.New(oldVal, newVal, undos)
        _Configuration = c
        _Suboption = o

    End Sub

    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="c"></param>
    ''' <param name="modingArgs"></param>
    ''' <param name="undoDesc"></param>
    Public Sub New(c As Configuration, o As IIsPresentInSolution, modingArgs As ModifyingValueEventArgs(Of Double), Optional undoDesc As String = "")
        MyBase.New(modingArgs, undoDesc)
        _Configuration = c
        _Suboption = o
    End Sub
    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="c"></param>
    ''' <param name="o"></param>
    ''' <param name="modingArgs"></param>
    ''' <param name="undos"></param>
    Public Sub New(c As Configuration, o As IIsPresentInSolution, modingArgs As ModifyingValueEventArgs(Of Double), undos As IUndoPack)
        MyBase.New(modingArgs, undos)
        _Configuration = c
        _Suboption = o
    End Sub

    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="copy"></param>
    Public Sub New(copy As ChangingDistributionEventArgs, undos As IUndoPack)

        MyBase.New(copy, undos)
        ' Configuration and suboption come from the changing args, so the changed event refers
        ' to the same item that was about to change.
        _Configuration = copy.Configuration
        _Suboption = copy.Suboption

    End Sub
    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="copy"></param>
    Public Sub New(copy As ChangedDistributionEventArgs)

        MyBase.New(copy)
        _Configuration = copy.Configuration
        _Suboption = copy.Suboption

    End Sub

End Class    ' END class

''' <summary>
'''     Arguments for the event that the focused distribution value has been canceled.
''' </summary>
Public Class ChangeDistributionCanceledEventArgs : Inherits ModifyValueCanceledEventArgs(Of Double)

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the configuration.
    ''' </summary>
    ''' 
    ''' <value>
    ''' The configuration.
    ''' </value>
    ''' -------------------------------------------------------------------------------------------------
    Public ReadOnly Property Configuration() As Configuration

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the suboption to whose distribution this applies.
    ''' </summary>
    ''' 
    ''' <value>
    ''' The suboption.
    ''' </value>
    ''' -------------------------------------------------------------------------------------------------
    Public ReadOnly Property Suboption() As IIsPresentInSolution

    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="c"></param>
    ''' <param name="currVal"></param>
    ''' <param name="rejected"></param>
    ''' <param name="context"></param>
    Public Sub New(c As Configuration, o As IIsPresentInSolution, currVal As Double, rejected As Double, Optional context As String = "")

        MyBase.New(currVal, rejected, context)
        _Configuration = c
        _Suboption = o

    End Sub
    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="c"></param>
    ''' <param name="o"></param>
    ''' <param name="l"></param>
    ''' <param name="currVal"></param>
    ''' <param name="rejected"></param>
    ''' <param name="context"></param>
    Public Sub New(c As Configuration, o As IIsPresentInSolution, l As Log, currVal As Double, rejected As Double, Optional context As String = "")

        MyBase.New(l, currVal, rejected, context)
        _Configuration = c
        _Suboption = o

    End Sub

    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="canceledArgs"></param>
    Public Sub New(canceledArgs As ChangingDistributionEventArgs)

        MyBase.New(canceledArgs)
        ' The canceled args name the same configuration and suboption as the change that was
        ' rejected.
        _Configuration = canceledArgs.Configuration
        _Suboption = canceledArgs.Suboption

    End Sub
    ''' <summary>
    ''' CREATE
    ''' </summary>
    ''' <param name="copy"></param>
    Public Sub New(copy As ChangeDistributionCanceledEventArgs)

        MyBase.New(copy)
        _Configuration = copy.Configuration
        _Suboption = copy.Suboption

    End Sub

End Class    ' END class

''' <summary>
''' SOS DOT benefit data.
''' </summary>
<TypeName("dot benefit data")>
Public Class DotBenefitData : Inherits SOSEntity

#Region "Events"

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Event raised when the focused technology distribution is changing.
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Event ChangingDotBenefitValue As Common.Events.UtilFuncs.EventHandler(Of DotBenefitData, ModifyingValueEventArgs(Of Pair(Of Double, Double)))

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Event raised when the focused technology distribution has changed (but before RaisePropertyChanged on
    ''' <see cref="DotBenefitValues"/>).
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Event AfterChangingDotBenefitValue As Common.Events.UtilFuncs.EventHandler(Of DotBenefitData, ModifyingValueEventArgs(Of Pair(Of Double, Double)))

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Event raised when the focused technology distribution has changed (after
    ''' RaisePropertyChanged on <see cref="DotBenefitValues"/>).
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Event ChangedDotBenefitValue As Common.Events.UtilFuncs.EventHandler(Of DotBenefitData, ModifiedValueWithUndoEventArgs(Of Pair(Of Double, Double)))

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Event raised when the changing of the focused technology distribution has been canceled.
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Event ChangeDotBenefitValueCanceled As Common.Events.UtilFuncs.EventHandler(Of DotBenefitData, ModifyValueCanceledEventArgs(Of Pair(Of Double, Double)))

#End Region   ' Events

#Region "Properties and Indexers"

    ' NOTE: SUPERCLASS OVERRIDE!
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return (Common.Util.UtilFuncs.GetTypeName(Of DotBenefitData)(Me, "Name"))
        End Get
    End Property

    Private Const DEFAULT_DB_VALUE As Double = 0.0

    ' NOTE: SUPERCLASS OVERRIDE!
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity

        Return (New DotBenefitData(Me, copyUID))

    End Function
    ' NOTE: SUPERCLASS OVERRIDE!
    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity

        Return (New DotBenefitData(Me, forSOS, copyUID))

    End Function

    ''' <summary>
    ''' Gets or sets the technology distribution value at the given connection from the distribution currently in
    ''' focus.
    ''' </summary>
    ''' <remarks>
    ''' Setting of this value should use a NEW UNDO PACK (that is, there is no "current composite undo" that is
    ''' destined to be committed to a global stack of undos).
    ''' </remarks>
    ''' <param name="forPresent">The connection for which to get/set the technology distribution; only
    ''' connections between two technologies in the same <see cref="Model"/> are eligible.</param>
    Default Public Property BroaderDotBenefitValue(forPresent As IIsPresentInSolution) As Double
        Get

            ' Second is the broader value and First is the focused value, and an option with
            ' no entry reads 0.
            Return (DotBenefitValues(forPresent).Second)

        End Get
        Set(value As Double)

            ' Keeps the focused half as it is and replaces only the broader half. For example,
            ' with the current pair (0.2, 0.5), setting 0.7 writes (0.2, 0.7). Each call uses
            ' a fresh UndoPack, so setting both halves one after the other gives two separate
            ' undo entries.
            DotBenefitValues(forPresent, New UndoPack("")) = Common.Util.UtilFuncs.MakePair(FocusedDotBenefitValue(forPresent), value)

        End Set
    End Property

    Public Property FocusedDotBenefitValue(forPresent As IIsPresentInSolution) As Double
        Get

            Return (DotBenefitValues(forPresent).First)

        End Get
        Set(value As Double)

            ' Mirror of the broader setter: the broader half is kept, only First changes, and
            ' a new UndoPack is opened for this single change.
            DotBenefitValues(forPresent, New UndoPack("")) = Common.Util.UtilFuncs.MakePair(value, Me.BroaderDotBenefitValue(forPresent))

        End Set
    End Property
    Public Property DotBenefitValues(forPresent As IIsPresentInSolution) As Pair(Of Double, Double)
        Get
            Dim val As Pair(Of Double, Double) = Nothing
            If Not _ipVals.TryGetValue(forPresent, val) Then
                Return (Common.Util.UtilFuncs.MakePair(DEFAULT_DB_VALUE, DEFAULT_DB_VALUE)) ' BLANK (if changed, both must be changed).
            Else
                Return (val)
            End If
        End Get
        Set(value As Pair(Of Double, Double))

            ' Same path as the two-parameter setter, with a new UndoPack for each assignment.
            DotBenefitValues(forPresent, New UndoPack("")) = value

        End Set
    End Property
    ''' <summary>
    ''' Sets the technology distribution value at the given connection from the distribution currently in
    ''' focus.
    ''' </summary>
    ''' <param name="forPresent">The connection for which to get/set the technology distribution; only
    ''' connections between two technologies in the same <see cref="Model"/> are eligible.</param>
    Public WriteOnly Property DotBenefitValues(forPresent As IIsPresentInSolution, undos As Undoing.IUndoPack) As Pair(Of Double, Double)

        Set(value As Pair(Of Double, Double))
            ' An absent key reads as (0, 0). Setting (0, 0) on an option that has no entry
            ' therefore returns at the check below with no events and no undo entry.
            Dim oldDB As Pair(Of Double, Double) = DotBenefitValues(forPresent)
            If (ComparePairs(value, oldDB)) Then
                Return
            End If

            Dim modingArgs As New ModifyingValueEventArgs(Of Pair(Of Double, Double))(oldDB, value,
                                                                      "Dot benefit value change", False)

            RaiseEvent ChangingDotBenefitValue(Me, modingArgs)
            RaiseEvent AfterChangingDotBenefitValue(Me, modingArgs)

            ' Cancel is read only after both Changing and AfterChanging have run. An
            ' AfterChanging handler is still called when a Changing handler has already
            ' cancelled, and it may cancel too.
            If Not (modingArgs.Cancel) Then

                ' See if it's removing a defined value or defining a new default value (if default value
                ' given and option not currently defined, then OK to NOT add the mapping):
                Dim newDefaultVal As Boolean = IsDefault(value)

                ' The undo entry is added before the dictionary is touched. It replays through
                ' DB_VAL_PROP, the one-parameter setter, which opens its own UndoPack, so an
                ' undo or redo raises the same Changing, Changed and PropertyChanged events as
                ' a normal edit.
                undos.Add(New UndoablePropertyChange(Me, DB_VAL_PROP, oldDB, value, forPresent))

                Dim dummy As Pair(Of Double, Double) = Nothing
                ' When the key is absent and the new pair is not the default, the key is
                ' inserted first with a placeholder, and the assignment below overwrites it.
                If Not _ipVals.TryGetValue(forPresent, dummy) AndAlso Not newDefaultVal Then
                    ' If removing the mapping OR new value is NOT the default OR mapping needs to be replaced...
                    _ipVals.Add(forPresent, dummy)
                End If

                ' Pairs equal to (0, 0) are removed, never stored, so the dictionary holds
                ' only non-default pairs and a missing key means (0, 0). Serialize and
                ' equality rely on that absence.
                If newDefaultVal Then
                    _ipVals?.Remove(forPresent)
                Else
                    _ipVals(forPresent) = value
                End If

                ' Raised after the dictionary is updated but before PropertyChanged, so these
                ' handlers already read the new pair.
                RaiseEvent ChangedDotBenefitValue(Me, New ModifiedValueWithUndoEventArgs(Of Pair(Of Double, Double))(modingArgs, undos))

                ' One property name is raised whichever option changed. Listeners cannot tell
                ' the key from this notification and must reread.
                RaisePropertyChanged("DotBenefitValues") ' HACK: Since it can only be called from within the class...

            Else

                ' A cancelled change leaves the dictionary unchanged and has already returned
                ' before any undo entry is added.
                RaiseEvent ChangeDotBenefitValueCanceled(Me, New ModifyValueCanceledEventArgs(Of Pair(Of Double, Double))(modingArgs))

            End If

        End Set
    End Property

    ' NOTE: "IReadOnlyDictionary" is only needed for receiving (be liberal) and then send by its natural type (UIDDict<K, V>):
    Public ReadOnly Property DotBenefitValues() As IReadOnlyDictionary(Of IIsPresentInSolution, Pair(Of Double, Double))
        Get
            ' Returns the live dictionary, not a copy, so callers see later edits.
            Return (_ipVals)
        End Get
    End Property

#End Region   ' Properties and Indexers

#Region "Object Overrides"

    '        NOTE: If a subclass adds any fields, it must override GetHashCode() to include them!

    Public Overrides Function Equals(obj As Object) As Boolean

        If (obj Is Me) Then
            Return (True)
        End If

        Dim other As DotBenefitData = TryCast(obj, DotBenefitData)
        If (other Is Nothing) Then
            Return (False)
        End If

        ' Decided entirely by the Entity comparison in the operator below. The benefit values
        ' do not take part.
        Return (Me = other)

    End Function
    '        NOTE: Be sure to check all base classes!
    Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

        If (other Is Me) Then
            Return (True)
        End If

        Dim otherB As DotBenefitData = TryCast(other, DotBenefitData)
        If (otherB Is Nothing) Then
            Return (False)
        End If

        ' As in Equals(Object), only the base comparison counts once the type matches, and the
        ' dictionary contents are not compared.
        Return (MyBase.Equals(other, idMap))

    End Function
    '        NOTE: Be sure to check all base classes!
    Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

        If (other Is Me) Then
            Return (True)
        End If

        Dim otherB As DotBenefitData = TryCast(other, DotBenefitData)
        If (otherB Is Nothing) Then
            Return (False)
        End If

        Return (MyBase.NonGUIDEquals(other))

    End Function

    Public Overloads Shared Operator =(o1 As DotBenefitData, o2 As DotBenefitData) As Boolean

        ' The reference check also returns True when both are Nothing.
        If (o1 Is o2) Then
            Return (True)
        End If

        ' NOTE: This works since Sub-entity is abstract:
        If Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then
            Return (False)
        End If

        Return (True)

    End Operator
    ' NOTE: Do NOT put this in subclasses:
    Public Overloads Shared Operator <>(o1 As DotBenefitData, o2 As DotBenefitData) As Boolean

        ' Defined through the = operator so the two can never disagree.
        Return (Not (o1 = o2))

    End Operator

#End Region   ' Object Overrides

#Region "Serialization"

    ''' <summary>
    ''' Stores the state of this instance in the given store.
    ''' </summary>
    ''' <remarks>
    ''' As an optimization, objects should not be added to the archive if they are considered to be owned by the
    ''' Solution Implementation (that is, the Solution Implementation procurement specifies something identical
    ''' or equivalent).
    ''' </remarks>
    ''' <param name="typeTag">    The exact tag to use for this instance. </param>
    ''' <param name="into">       The location at which this stores its data (as the given type). </param>
    ''' <param name="forAppVersion">   The File version to target. </param>
    ''' <param name="errLog">     If non-null, the error log on which to log any errors. </param>
    '''
    ''' <returns> Log or null if no error. </returns>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Only non-default pairs are written, keyed by UID, because (0, 0) pairs are never
        ' kept in the dictionary.
        into.AddObject("BenefitValues", Identified.UtilFuncs.ExtractUIDs(_ipVals))

        Return (errLog)

    End Function
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Loading does not fill _ipVals. The keys stay as Guids in _resDat until
        ' ResolveAllReferences looks up the matching options in this SOS.
        _resDat = New ResolveData() With {
            .BenefitValues = UtilFuncs.ExtractIDDictionary(Of Pair(Of Double, Double))(from, "BenefitValues", StringID, errLog, "")}

        Return (errLog)

    End Function

    Public Overrides Sub ResolveAllReferences()

        MyBase.ResolveAllReferences()

        ' A loaded or cloned instance with an empty StringID gets the same name the
        ' single-argument constructor uses.
        If (String.IsNullOrEmpty(StringID)) Then
            StringID = "Dot Benefit Data"
        End If

        If (_resDat Is Nothing) Then
            Return
        End If

        ' Nothing left to resolve, so the pending data is dropped.
        If (_resDat.BenefitValues Is Nothing) Then
            _resDat = Nothing
            Return
        End If

        Dim resolvedAll As Boolean = True
        ' Each ID is tried as a technology suboption first and only then as a compound option.
        ' If both exist under one ID, the suboption wins.
        For Each kvp In _resDat.BenefitValues

            ' First look for a plain option:
            Dim sub1 = FindSuboption(kvp.Key)
            If (sub1 Is Nothing) Then

                Dim comp = FindCompoundOption(kvp.Key)
                If (comp Is Nothing) Then
                    resolvedAll = False
                    Continue For
                Else
                    ' Falls through to complete the mapping...
                    _ipVals(comp) = kvp.Value
                End If

            Else
                ' Falls through to complete the mapping...
                _ipVals(sub1) = kvp.Value
            End If

        Next

        ' _resDat is kept whenever any ID stayed unresolved. It is cleared only once every
        ' entry was found.
        If (resolvedAll) Then
            _resDat = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Finds the Suboption with the given UID on this instance's Technology Option.
    ''' </summary>
    Private Function FindSuboption(id As Guid) As IIsPresentInSolution

        Dim sub1 As TechnologySuboption = Nothing

        ' SOS-level technology options are searched before each model's local options, and the
        ' first match is returned. Each owner maps the ID through its own ResolveID before the
        ' lookup.
        For Each tOp In mySOS.TechnologyOptions

            sub1 = Nothing
            Dim baseID As Guid = tOp.ResolveID(id)
            If (tOp.Suboptions.TryGetItem(baseID, sub1)) Then
                Return sub1
            End If

        Next

        For Each m As Model In mySOS.Models

            For Each mOp In m.LocalTechnologyOptions

                Dim sub2 As TechnologySuboption = Nothing
                Dim id2 As Guid = mOp.ResolveID(id)
                If (mOp.Suboptions.TryGetItem(id2, sub2)) Then
                    Return sub2
                End If

            Next

        Next

        Return Nothing

    End Function
    ' NOTE: SIMILAR TO "FindSuboption()" IN SOSTechnologyOption.get_Suboptions() (only returns either a base or model compound option):
    ''' <summary>
    ''' Searches the options in this instance's SOS (or models) for a CompoundOption with the given ID.
    ''' </summary>
    Private Function FindCompoundOption(id As Guid) As IIsPresentInSolution

        Dim comp As SOSCompoundOption = Nothing
        ' The SOS's own compound options are checked before any model's, and the first match
        ' is returned.
        If (mySOS.CompoundOptions.TryGetItem(mySOS.ResolveID(id), comp)) Then
            Return (comp)
        End If

        For Each m As Model In mySOS.Models
            Dim compB As ModelCompoundOption = Nothing
            If (m.CompoundOptions.TryGetItem(m.ResolveID(id), compB)) Then
                Return (compB)
            End If
        Next

        Return (Nothing)

    End Function

    ''' <summary>
    ''' Exact floating-point comparison. A pair holding NaN never equals anything, itself
    ''' included, so writing it again always goes through the full event and undo path.
    ''' </summary>
    Private Function ComparePairs(p1 As Pair(Of Double, Double), p2 As Pair(Of Double, Double)) As Boolean
        Return ((p1.First = p2.First) AndAlso (p1.Second = p2.Second))
    End Function

    Private Shared ReadOnly Property IsDefault(p1 As Pair(Of Double, Double)) As Boolean
        Get
            ' Compares against the literal 0, not DEFAULT_DB_VALUE, so the two must be kept
            ' equal. Negative zero also counts as 0 here, which means (-0.0, 0.0) is treated
            ' as default and removed.
            Return ((p1.First = 0) AndAlso (p1.Second = 0))
        End Get
    End Property

#End Region   ' Serialization

#Region "Constructors"

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Construct an empty distribution data rule.
    ''' </summary>
    ''' <param name="forSOS">    The SystemOfSystems to which this rule will be applied. </param>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub New(forSOS As SystemOfSystems)
        MyBase.New(forSOS, "Dot Benefit Data")
    End Sub
    Public Sub New(forSOS As SystemOfSystems, name As String)
        MyBase.New(forSOS, name)
    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Copy constructor.  Meant to be used only within Solution.Clone().
    ''' </summary>
    ''' <remarks>
    ''' When copied, the new one is NOT added to the copied instance's owner's Rules collection.
    ''' </remarks>
    ''' <param name="copy">    The rule to copy. </param>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub New(copy As DotBenefitData, Optional copyUID As Boolean = False)
        ' The copy stays in the source's SOS. This overload defaults copyUID to False, while
        ' the three-argument one defaults it to True.
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Copy constructor.  Meant to be used only within Solution.Clone().
    ''' </summary>
    ''' <remarks>
    ''' When copied, the new one is NOT added to the copied instance's owner's Rules collection.
    ''' </remarks>
    ''' <param name="copy">          The rule to copy. </param>
    ''' <param name="forSOS">        The new owner for the clone. </param>
    ''' <param name="copyUID"></param>
    ''' -------------------------------------------------------------------------------------------------
    Public Sub New(copy As DotBenefitData, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)

        MyBase.New(copy, forSOS, copyUID)

        ' The clone starts with an empty dictionary. Only the copied IDs are kept, and they
        ' are resolved against forSOS's options in ResolveAllReferences, so the clone never
        ' points at the source SOS's objects.
        _resDat = New ResolveData() With {
            .BenefitValues = Identified.UtilFuncs.ExtractUIDs(copy._ipVals)}

    End Sub

#End Region   ' Constructors

#Region "Fields"

    Private ReadOnly _ipVals As New UIDDictionary(Of IIsPresentInSolution, Pair(Of Double, Double))(64)

    Private _resDat As ResolveData = Nothing

    ''' <summary>
    ''' Resolved by name and by its single IIsPresentInSolution parameter, so it picks the
    ''' read-write indexed DotBenefitValues and not the parameterless or two-parameter
    ''' overloads. Renaming that property or changing its parameter list makes this Nothing, and
    ''' the undo entries recorded below then point at no property.
    ''' </summary>
    Private Shared ReadOnly DB_VAL_PROP As System.Reflection.PropertyInfo = GetType(DotBenefitData).GetProperty("DotBenefitValues", {GetType(IIsPresentInSolution)})

#End Region   ' Fields

    ''' <summary>
    ''' Holds option IDs from loading or cloning until they can be matched to live option
    ''' objects.
    ''' </summary>
    Private Class ResolveData

        ''' -------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' IDs of resolve dot benefit value data. May be null.
        ''' </summary>
        ''' -------------------------------------------------------------------------------------------------
        Public Property BenefitValues() As IDictionary(Of Guid, Pair(Of Double, Double))

    End Class    ' END class

End Class    ' END class
