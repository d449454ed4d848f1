#Region "Imports"

Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.DataManagement
Imports Common.DataManagement.DB
Imports Common.Collections
Imports Common.Undoing

#End Region

''' <summary>
''' Base for entities that exist only inside a MicrogridSizingCapability. Their Site is always taken
''' from that capability.
''' </summary>
Public MustInherit Class MSCEntity
    Inherits SiteEntity
    Implements IMSCEntity

#Region "Properties"

#Region "MicrogridSizingCapability"
    Public ReadOnly Property MicrogridSizingCapability() As MicrogridSizingCapability Implements IMSCEntity.MicrogridSizingCapability
        Get
            ' Nothing when the entity was built without a MicrogridSizingCapability.
            Return myMSC
        End Get
    End Property

    Protected WithEvents myMSC As MicrogridSizingCapability
#End Region

#End Region

#Region "Entity Overrides"

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Adds this level's prototypes after the base ones, so the list holds the whole
        ' inheritance chain.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

#Region "Type-specific Log Entry Management"
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MSCEntity), False)

    ''' <summary>
    ''' Registers the log entries for all IMSCEntity types.
    ''' </summary>
    ''' <param name="reg">The registry into which the log entries should be added.</param>
    ''' <remarks>Be sure to assign all log entries new, unique numbers.  Do not remove entries or modify the numbering scheme.</remarks>
    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Entity entries are registered before the MSCEntity entries.
        Common.Entities.Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
#End Region

#End Region

#Region "Siteentity Overrides"

    ''' <summary>
    ''' Not allowed, since there is no global mode for any IMSCEntity;
    ''' MicrogridSizingCapabilities can be cloned, but clones of IMSCEntities cannot exist anywhere outside an MSC.
    ''' </summary>
    ''' <exception cref="ApplicationError">Always thrown.  A MicrogridSizingCapability must be specified
    ''' when cloning an IMSCEntity.</exception>
    Public Overloads Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
        ' Always throws, whatever arguments are passed; use the overload that takes a
        ' MicrogridSizingCapability.
        Throw New ApplicationError("An MSCEntity cannot be cloned without a MicrogridSizingCapability.")
    End Function

#Region "Win Control Data Management"
    Private Const MSCID_TAG As String = "MSCID"
    Private Class ResolveData
        Public Property MSCID As Guid = Guid.Empty
    End Class

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version,
                                        Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Written after the base fields. It needs myMSC set, so an entity built without a
        ' MicrogridSizingCapability cannot be serialized.
        into.AddGuid(MSCID_TAG, myMSC.GUID)

        Return errLog
    End Function

#End Region

#End Region

#Region "IMSCEntity"
    Public MustOverride Overloads Sub Install(ByVal into As MicrogridSizingCapability, Optional ByVal undos As IUndoPack = Nothing) Implements IMSCEntity.Install

    Public MustOverride Overloads Function Clone(ByVal forMG As MicrogridSizingCapability, Optional ByVal copyUID As Boolean = False) As IMSCEntity Implements IMSCEntity.Clone
#End Region

#Region "Constructors"

#Region "Defaults"
    Public Sub New(ByVal msc As MicrogridSizingCapability)
        Me.New(msc, String.Empty)
    End Sub

    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal name As String)
        ' Tolerates a missing MicrogridSizingCapability by passing Nothing as the Site.
        MyBase.New(If(msc Is Nothing, Nothing, msc.Site), name, True, True)
        myMSC = msc
    End Sub
#End Region

    Public Sub New(ByVal copy As MSCEntity, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.MicrogridSizingCapability, copyUID)
    End Sub

    Public Sub New(ByVal copy As MSCEntity, ByVal forMSC As MicrogridSizingCapability, Optional ByVal copyUID As Boolean = False)
        ' Unlike the constructor above, forMSC is used directly and must not be Nothing. The copy
        ' moves to the Site of forMSC.
        MyBase.New(copy, forMSC.Site, copyUID)
        myMSC = forMSC
    End Sub
#End Region

End Class
