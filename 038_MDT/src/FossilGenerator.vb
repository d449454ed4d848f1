Imports System.ComponentModel
Imports System.Numerics
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports MDT.MDT_ID_Dispenser.MDTID

''' <summary>
''' Generator that can also serve one thermal load. The load is held by reference, saved as its
''' GUID, and looked up again after loading or copying.
''' </summary>
<TypeName("fossil generator")>
Public MustInherit Class FossilGenerator(Of SpecT As {FossilGeneratorSpec, IVoltageNode})
    Inherits Generator(Of SpecT)

    ''' <summary>
    ''' The specification of the <see cref="FossilGenerator"/> under design in this grid.
    ''' </summary>
    ''' <remarks>
    ''' A <see cref="FossilGenerator"/>'s exact specification can be manipulated at 
    ''' runtime.  However, specification changes are generally
    ''' expected to occur due the user selecting from a pool of pre-defined
    ''' specifications.
    ''' </remarks>
    Public MustOverride ReadOnly Property FossilGeneratorSpecifications() As Common.Collections.IReadOnlyList(Of FossilGeneratorSpec)

    ''' <summary>
    ''' Description of the ThermalLoad property
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly THERM_LOAD_PROP As Reflection.PropertyInfo =
                            GetType(FossilGenerator(Of SpecT)).GetProperty("ThermalLoad", Type.EmptyTypes)
    Public Event ChangingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of FossilGenerator(Of SpecT), ModifyingValueEventArgs(Of ThermalLoad))
    Public Event AfterChangingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of FossilGenerator(Of SpecT), ModifyingValueEventArgs(Of ThermalLoad))
    Public Event ChangedThermalLoad As Common.Events.UtilFuncs.EventHandler(Of FossilGenerator(Of SpecT), ModifiedValueWithUndoEventArgs(Of ThermalLoad))
    Public Event ChangeThermalLoadCanceled As Common.Events.UtilFuncs.EventHandler(Of FossilGenerator(Of SpecT), ModifyValueCanceledEventArgs(Of ThermalLoad))
    ''' <summary>
    ''' Serialize and Deserialize share this key, so renaming it stops saved files from
    ''' reconnecting their thermal load.
    ''' </summary>
    Private Const THERM_LOAD_ID_TAG As String = "ThermLoadID"
    Private WithEvents myThermLoad As ThermalLoad

    ''' <summary>
    ''' Gets the type name of this <see cref="FossilGenerator"/>, which is simply "fossilgenerator"
    ''' </summary>
    ''' <returns></returns>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    ''' <summary>
    ''' Get/sets the thermal load being served by this <see cref="FossilGenerator"/>
    ''' </summary>
    ''' <remarks>A value of <c>NULL</c> indicates the <see cref="FossilGenerator"/>
    ''' is not serving a thermal load</remarks>
    ''' <returns>The <see cref="ThermalLoad">thermal load</see> attached to this
    ''' <see cref="FossilGenerator"/> or <c>NULL</c> if the <see cref="FossilGenerator"/>
    ''' is not serving a thermal load</returns>
    <EventAffiliatedValue(),
        Description("The thermal load being served by this generator.")>
    Public Property ThermalLoad() As ThermalLoad
        Get
            Return myThermLoad
        End Get
        Set(ByVal value As ThermalLoad)
            Dim undos As IUndoPack
            undos = New UndoPack
            ' Each plain assignment gets its own undo pack. Use the indexed setter to bundle
            ' this change with others into one undo step.
            ThermalLoad(undos) = value
        End Set
    End Property

    Public WriteOnly Property ThermalLoad(ByVal undos As IUndoPack) As ThermalLoad
        Set(value As ThermalLoad)
            ' THERM_LOAD_PROP was looked up with an empty parameter list, so it names the
            ' parameterless ThermalLoad and not this indexed overload. The description is
            ' built from myThermLoad before the change is made.
            UndoManager.ExecuteUndoablePropertyChange(Of FossilGenerator(Of SpecT), ThermalLoad)(
                                                    Me,
                                                    NameOf(ThermalLoad),
                                                    myThermLoad,
                                                    value,
                                                    ChangingThermalLoadEvent,
                                                    AfterChangingThermalLoadEvent,
                                                    ChangedThermalLoadEvent,
                                                    ChangeThermalLoadCanceledEvent,
                                                    AddressOf RaisePropertyChanged,
                                                    THERM_LOAD_PROP,
                                                    "thermal load change",
                                                    Common.Entities.UtilFuncs.BuildChangeDescription("Thermal load", Me, myThermLoad, value), undos)
        End Set
    End Property

    ''' <summary>
    ''' Gets a custom description of the <see cref="ThermalLoad"/> parameter.
    ''' </summary>
    ''' <returns>a string containing a custom description</returns>
    Public Shared ReadOnly Property ThermalLoadDescription() As String
        Get
            Return GetDisplayValue(
                GetType(FossilGenerator(Of SpecT)),
                NameOf(ThermalLoad))
        End Get
    End Property

    ''' <summary>
    ''' Add properties describing this <see cref="FossilGenerator"/>
    ''' to the given property table.
    ''' </summary>
    ''' <param name="pe"></param>
    Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        ' NOMINAL VOLTAGE
        If Driver.INSTANCE.PRMSettings.WillComputePowerflow Then
            GetNominalVoltageProperties(pe, Me)
        End If

        ' The sub-property is only added when a load is attached.
        If ThermalLoad IsNot Nothing Then
            pe.AddSubProperty("Thermal Load",
                              ThermalLoad.StringID, "Basic Properties", "", Nothing, Nothing, Nothing)
        End If
    End Sub
    Public Overrides Overloads Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Me) Then Return True

        Dim thatDisp As FossilGenerator(Of SpecT) = TryCast(obj, FossilGenerator(Of SpecT))

        ' Equality follows the = operator: the base generator fields and the thermal load's
        ' GUID.
        Return thatDisp IsNot Nothing AndAlso (Me = thatDisp)
    End Function
    Public Overloads Overrides Function Equals(ByVal other As IEntity,
                                              ByVal idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True

        Dim that As FossilGenerator(Of SpecT) = TryCast(other, FossilGenerator(Of SpecT))

        If (that Is Nothing) Then Return False
        If (Not MyBase.Equals(other, idMap)) Then Return False

        ' Thermal loads are compared through idMap, so loads with remapped IDs can still
        ' match. Both being Nothing counts as equal.
        Return Common.Entities.UtilFuncs.EqualsMaybeNull(Me.myThermLoad, that.myThermLoad, idMap)

    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True

        Dim that As FossilGenerator(Of SpecT) = TryCast(other, FossilGenerator(Of SpecT))

        If (that Is Nothing) Then Return False
        If (Not MyBase.NonGUIDEquals(other)) Then Return False

        ' Ignores GUIDs, so a copy with new IDs still matches when its settings agree.
        Return NonGUIDEqualsMaybeNull(Me.myThermLoad, that.myThermLoad)

    End Function

    Public Shared Operator =(ByVal o1 As FossilGenerator(Of SpecT),
                             ByVal o2 As FossilGenerator(Of SpecT)) As Boolean
        ' Casting to the base type calls Generator's operator. Comparing as FossilGenerator
        ' here would call this operator again and recurse forever.
        If (Not CType(o1, Generator(Of SpecT)) = CType(o2, Generator(Of SpecT))) Then Return False
        ' Thermal loads are compared by GUID, and two Nothing loads count as equal.
        Return GUIDEqualsMaybeNull(o1.myThermLoad, o2.myThermLoad)
    End Operator

    Public Shared Operator <>(ByVal o1 As FossilGenerator(Of SpecT),
                              ByVal o2 As FossilGenerator(Of SpecT)) As Boolean
        ' Defined as the negation of = so the two operators can never disagree.
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' Writes the state of this object to an serialization node
    ''' </summary>
    ''' <param name="typeTag">The tag to use when serializing the type of this
    ''' object.</param>
    ''' <param name="into">The node into which this object should be serialized.</param>
    ''' <param name="forAppVersion">The version of the executing application</param>
    ''' <param name="errLog">A log into which errors may be recorded if they occur</param>
    ''' <returns><paramref name="errLog"/></returns>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                         ByVal forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                         As Common.Logging.Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog) ' NO_TRANSLATE

        ' No tag is written when there is no load. Deserialize treats the missing tag as "no
        ' thermal load".
        If (myThermLoad IsNot Nothing) Then
            into.AddGuid(THERM_LOAD_ID_TAG, myThermLoad.GUID)
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Helper structure that holds deserialized data prior
    ''' to resolution to references after all grid components
    ''' have been deserialized
    ''' </summary>
    Private Class ResolveData
        Public Property ThermLoadID As Guid
    End Class

    ''' <summary>
    ''' Non-Nothing while a thermal-load reference is waiting to be resolved. It is set by
    ''' Deserialize and the copy constructor, and cleared once the load is found or the saved ID
    ''' is empty.
    ''' </summary>
    Private _resDat As ResolveData = Nothing

    ''' <summary>
    ''' Read the state of this object from a serialization node
    ''' </summary>
    ''' <param name="typeTag">The tag used for the type of this object</param>
    ''' <param name="from">The node from which this object should
    ''' be deserialized.</param>
    ''' <param name="forAppVersion">The version of the executing application</param>
    ''' <param name="errLog">A log to which any errors which occur
    ''' will be logged</param>
    ''' <returns><paramref name="errLog"/></returns>
    ''' <remarks>This method resolves as many references as possible within
    ''' this GridComponent depending on whether the referenced objects
    ''' have yet been deserialized.</remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                          ByVal forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) _
                                          As Common.Logging.Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog) ' NO_TRANSLATE

        ' This must be done in deserialization because we need to see if there are any
        ' excess duplicates at the lower ID which we should pick up in the Microgrid
        ' component.
        _resDat = New ResolveData() With {
            .ThermLoadID = from.ExtractGuid(THERM_LOAD_ID_TAG, Guid.Empty, Nothing, StringID)
        }

        Return errLog
    End Function

    ''' <summary>
    ''' Connect this object to any references to it.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' Nothing is resolved while the generator has no microgrid. In that case _resDat is
        ' kept so a later call can still connect the load.
        If (Me._resDat IsNot Nothing) AndAlso (Me.myMicrogrid IsNot Nothing) Then

            ' Guid.Empty means the saved generator served no thermal load.
            If (Me._resDat.ThermLoadID = Guid.Empty) Then
                Me.myThermLoad = Nothing
                Me._resDat = Nothing
                Return
            End If

            ' The saved ID goes through ResolveID before the lookup, so a load whose ID has
            ' been remapped is still found. The microgrid's own loads are searched first, then
            ' each design option in order, and the first match wins.
            If (Me.myMicrogrid.ThermalLoads.TryGetItem(Me.myMicrogrid.ResolveID(Me._resDat.ThermLoadID), Me.myThermLoad)) Then
                _resDat = Nothing
                Return
            Else
                For Each design As MicrogridDesignOption In Me.myMicrogrid.DesignOptions
                    If (design.ThermalLoads.TryGetItem(design.ResolveID(Me._resDat.ThermLoadID), Me.myThermLoad)) Then
                        Me._resDat = Nothing
                        Return
                    End If
                Next design
            End If

        End If
    End Sub

    Public Overrides Overloads Function VerifyAllReferencesResolved(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        Return errLog
    End Function

    Private Sub myMicrogrid_RemovedThermalLoad(ByVal sender As Microgrid,
                                                ByVal args As ModifiedListWithUndoEventArgs(Of ThermalLoad)) _
                                                Handles myMicrogrid.RemovedThermalLoad
        ' This is a reference comparison, so only the exact removed instance is detached. The
        ' clear is recorded in the removal's own undo pack, so undoing the removal also
        ' restores the link.
        If (args.Item Is myThermLoad) Then
            ThermalLoad(args.UndoPack) = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="FossilGenerator(Of SpecT)"/> 
    ''' </summary>
    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG)
    End Sub

    ''' <summary>
    ''' Create a new <see cref="FossilGenerator(Of SpecT)"/>.
    ''' </summary>
    ''' <param name="b">the bus at which this particular instance
    ''' of a <see cref="GridComponent"/> will be located</param>
    Public Sub New(ByVal b As Bus)
        Me.New(b, String.Empty)
    End Sub

    ''' <summary>
    ''' Create a new <see cref="FossilGenerator"/>.
    ''' </summary>
    ''' <param name="b">the bus at which this particular instance
    ''' of a <see cref="GridComponent"/> will be located</param>
    ''' <param name="name"></param>
    Public Sub New(ByVal b As Bus, ByVal name As String)
        MyBase.New(b, name)
    End Sub

    Public Sub New(ByVal copy As FossilGenerator(Of SpecT), Optional ByVal copyUID As Boolean = False)
        ' The copy is placed on the same bus as the source.
        Me.New(copy, copy.Bus, copyUID)
    End Sub

    Public Sub New(ByVal copy As FossilGenerator(Of SpecT),
                   ByVal b As Bus, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, b, copyUID)
        ' The copy does not take the source's thermal load directly. Only its GUID is kept, so
        ' ResolveAllReferences can find the matching load in this copy's own microgrid. Until
        ' then the copy's ThermalLoad stays unset.
        _resDat = New ResolveData() With {
            .ThermLoadID = If(copy.myThermLoad Is Nothing, Guid.Empty, copy.myThermLoad.GUID)
        }
    End Sub

End Class
