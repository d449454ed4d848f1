' Holds one iteration's summary for a system of systems: an iteration number, a numeric user value
' and a keyed collection of upgrade configurations. Outside code can only read these values; they
' change through protected setters, which NewIterationData makes public. Copies can be pointed at
' a different SystemOfSystems. ResolveAllReferences forwards to each configuration once loading is
' done. Serialize writes the GUID, the iteration, the user value and the configurations, while
' Deserialize restores everything except the iteration, which comes from construction.
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Serialization
Imports Common.Databinding
Imports Common.Logging
Imports Common.Util

'Represents a summary of an iteration in the search for options.
Public Class IterationData : Inherits BasicUniquelyIdentified : Implements Serialization.ISerializable
#Region "ISerializable"

    Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing
    Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing

#End Region 'ISerializable

#Region "Public Properties"

    ''' <summary>
    ''' Each configuration is deserialized against this value, so it must be set before Deserialize
    ''' runs; the copy constructors may point it at another system.
    ''' </summary>
    Public Property SystemOfSystems As SystemOfSystems

    Public ReadOnly Property Iteration As Integer
        Get
            Return m_iteration
        End Get
    End Property

    Public ReadOnly Property [UserData] As Double
        Get
            Return m_userData
        End Get
    End Property

    ''' <summary>
    ''' Returns the live collection as read-only; it changes only through the protected setters and
    ''' Deserialize.
    ''' </summary>
    Public ReadOnly Property Configurations As IReadOnlyKeyedCollection(Of Guid, SOSUpgradeConfiguration)
        Get
            Return m_configs
        End Get
    End Property

#End Region 'Public Properties

#Region "Public Methods"

    ''' <summary>
    ''' Forwards to every configuration; IterationDataSet reaches this through its own
    ''' ResolveAllReferences once all items are loaded.
    ''' </summary>
    Public Overridable Sub ResolveAllReferences()
        For Each cfg As SOSUpgradeConfiguration In m_configs
            cfg.ResolveAllReferences()
        Next
    End Sub

#End Region 'Public Methods

#Region "Protected Methods"

    Protected Sub AddConfiguration(config As SOSUpgradeConfiguration)
        m_configs.Add(config)
    End Sub

    Protected Sub ClearConfigurations()
        m_configs.Clear()
    End Sub

    Protected Sub SetUserData([data] As Double)
        m_userData = [data]
    End Sub

    Protected Sub SetIteration(it As Integer)
        m_iteration = it
    End Sub

#End Region 'Protected Methods

#Region "Private Data Members"

    Private m_iteration As Integer
    Private m_userData As Double
    Private ReadOnly m_configs As UIDKeyedCollection(Of SOSUpgradeConfiguration)

#End Region 'Private Data Members

#Region "Constructors"

    Public Sub New(forSOS As SystemOfSystems, iteration As Integer)
        Me.New(forSOS, iteration, Double.MinValue)
    End Sub

    Public Sub New(forSOS As SystemOfSystems, iteration As Integer, userData As Double)
        Me.SystemOfSystems = forSOS
        Me.m_iteration = iteration
        Me.m_userData = userData
        Me.m_configs = New UIDKeyedCollection(Of SOSUpgradeConfiguration)()
    End Sub

    ''' <summary>
    ''' Keeps the source's GUID only when copyUID is True; the configuration collection is a new
    ''' instance filled from the source's, so adding to one collection leaves the other unchanged.
    ''' </summary>
    Public Sub New(copy As IterationData, forSOS As SystemOfSystems, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        Me.SystemOfSystems = forSOS

        Me.m_iteration = copy.m_iteration
        Me.m_userData = copy.m_userData
        Me.m_configs = New UIDKeyedCollection(Of SOSUpgradeConfiguration)(copy.m_configs, 0)
    End Sub

    Public Sub New(copy As IterationData, Optional copyUID As Boolean = False)
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub

#End Region 'Constructors

#Region "ISerializable"

    ''' <summary>
    ''' Writes GUID, Iteration, UserData, then every configuration under the given type tag; the
    ''' Serializing event fires before anything is written.
    ''' </summary>
    Public Overridable Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As [Logging].Log = Nothing) As [Logging].Log Implements ISerializable.Serialize
        Logging.UtilFuncs.ValidateLog(errLog)
        RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))

        into.AddGuid("GUID", Me.GUID)
        into.AddInt32("Iteration", Me.m_iteration)
        into.AddDouble("UserData", Me.m_userData)

        Entities.UtilFuncs.SerializeEntities(Of SOSUpgradeConfiguration)(into, Me.m_configs, typeTag, errLog)

        Return errLog
    End Function

    Public Overridable Function Deserialize(ByVal typeTag As Object,
                                            ByVal from As IInputArchiveNode,
                                            ByVal forAppVersion As Version,
                                            Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log Implements ISerializable.Deserialize

        Logging.UtilFuncs.ValidateLog(errLog)
        RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))
        ' Iteration is not read back here; it comes from construction, and IterationDataSet reads
        ' it from the archive node and passes it in.
        Me.ResetUID(Serialization.UtilFuncs.ExtractGuid(from, "GUID", from.Name))
        Me.m_userData = Serialization.UtilFuncs.ExtractDouble(from, "UserData", from.Name)

        ' Configurations are appended to whatever the collection already holds, and each one is
        ' built against this item's SystemOfSystems.
        For Each it As IInputArchiveNode In from.ChildrenOfType(GetType(SOSUpgradeConfiguration), False)
            Dim result As Pair(Of SOSUpgradeConfiguration, Logging.Log) _
                = it.Deserialize(Of SOSUpgradeConfiguration)(typeTag, errLog, Me.SystemOfSystems)
            Me.m_configs.Add(result.First)
        Next

        Return errLog
    End Function

#End Region 'ISerializable

End Class
