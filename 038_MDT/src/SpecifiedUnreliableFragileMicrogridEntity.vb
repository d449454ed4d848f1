' Abstract base for site entities that also belong to a microgrid, keeping the owning microgrid
' alongside the site held by the base class. Constructors pass the given microgrid's site to the
' base class, so both references come from the same microgrid. Reassigning the microgrid goes
' through the undo manager, which raises the four change events and records the change in an undo
' pack. Verification overrides label their messages with the microgrid's type-and-ID string, and
' serialization writes the microgrid's GUID after the base data. Derived classes must supply
' installation, ownership checking and microgrid-aware cloning.
Imports Common
Imports Common.Entities
Imports Common.Identified
Imports Common.Serialization

Imports Common.Undoing
Imports Common.Util
Imports Common.DataManagement
Imports Common.Logging
Imports Common.Exceptions

Public MustInherit Class SpecifiedUnreliableFragileMicrogridEntity(Of SpecT As Specification)
    Inherits SpecifiedUnreliableFragileSiteEntity(Of SpecT)
    Implements IMicrogridEntity


    ''' <summary>
    ''' The four events below are passed to the undo manager as the before, after,
    ''' completed-with-undo and canceled notifications for a microgrid change.
    ''' </summary>
    Public Event ChangingMicrogrid As Events.UtilFuncs.EventHandler(Of IMicrogridEntity, Events.ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangingMicrogrid
    Public Event AfterChangingMicrogrid As Events.UtilFuncs.EventHandler(Of IMicrogridEntity, Events.ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.AfterChangingMicrogrid
    Public Event ChangedMicrogrid As Events.UtilFuncs.EventHandler(Of IMicrogridEntity, Events.ModifiedValueWithUndoEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangedMicrogrid
    Public Event ChangeMicrogridCanceled As Events.UtilFuncs.EventHandler(Of IMicrogridEntity, Events.ModifyValueCanceledEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangeMicrogridCanceled

    ''' <summary>
    ''' Archive key under which Serialize stores the owning microgrid's GUID.
    ''' </summary>
    Private Const MG_ID_TAG As String = "MicrogridID"

    Protected WithEvents myMicrogrid As Microgrid

    Public MustOverride Overloads Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install

#Region "Verification"
    Public MustOverride Function CheckIsOwned(Optional errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned
#End Region

#Region "Cloning"
    Public MustOverride Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity Implements IMicrogridEntity.Clone
#End Region


#Region "Properties"
    ''' <summary>
    ''' Passed to the undo manager as the reflected property being changed; Type.EmptyTypes selects
    ''' the non-indexed Microgrid property rather than the overload taking an undo pack.
    ''' </summary>
    Private Shared ReadOnly MG_PROP As System.Reflection.PropertyInfo = GetType(SpecifiedUnreliableFragileMicrogridEntity(Of SpecT)).GetProperty("Microgrid", Type.EmptyTypes)
    Public Overloads Property Microgrid As Microgrid Implements IMicrogridEntity.Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(mg As Microgrid)
            ' A fresh, unnamed UndoPack is created so that a plain assignment still goes through
            ' the undoable path.
            Microgrid(New UndoPack("")) = mg
        End Set
    End Property

    Public Overloads WriteOnly Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
        Set(mg As Microgrid)
            ' Identity comparison, so assigning the same instance raises no events and records no
            ' undo entry; the comparer passed below also compares by reference.
            If Not mg Is Microgrid Then
                UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid) _
                    (Me, StringID, NameOf(Microgrid), myMicrogrid, mg,
                    ChangingMicrogridEvent, AfterChangingMicrogridEvent,
                    ChangedMicrogridEvent, ChangeMicrogridCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    MG_PROP, NameOf(Microgrid),
                    Common.Undoing.UtilFuncs.BuildChangeDescription(Of Microgrid)("microgrid", TypeName, Microgrid, mg),
                    undos, ReferenceEqualityComparer(Of Microgrid).INSTANCE, True)
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
        Get
            ' True when FindFirstPath returns a path within the owning microgrid for this entity,
            ' and false when it returns Nothing.
            Return UtilFuncs.FindFirstPath(Microgrid, Me, True) IsNot Nothing
        End Get
    End Property
#End Region

#Region "Verification"
    Public Overrides Function CheckRetrofitCost(Optional errLog As Log = Nothing) As Log
        ' The base check is reused with the microgrid's type-and-ID string, first letter
        ' capitalized, as the message label; the three checks below follow the same pattern.
        Return CheckRetrofitCost(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

    Public Overrides Function CheckHasSpecifications(Optional errLog As Log = Nothing) As Log
        Return CheckHasSpecifications(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

    Public Overrides Function CheckHasBaselineSpecification(Optional errLog As Log = Nothing) As Log
        Return CheckHasBaselineSpecification(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

    Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
        Return CheckHasFailureModes(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        ' The ownership check runs after the base usability checks and is given the same errLog.
        Call CheckIsOwned(errLog)
        Return errLog
    End Function
#End Region

#Region "Cloning"
    Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
        ' Cloning with only a site always throws, because a microgrid entity needs a microgrid;
        ' the Clone overload taking a Microgrid is the one to use.
        Throw New ApplicationError("A Microgrid entity cannot be cloned without a microgrid.")
    End Function
#End Region

#Region "Serialization"
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' The GUID is written after the base class's fields, under MG_ID_TAG.
        Call into.AddGuid(MG_ID_TAG, myMicrogrid.GUID)
        Return errLog
    End Function

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        Return VerifyAllReferencesResolved(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function
#End Region

#Region "Constructors"
    Public Sub New()
        ' Leaves myMicrogrid as Nothing.
        MyBase.New()
    End Sub

    Public Sub New(mg As Microgrid)
        Me.New(mg, String.Empty)
    End Sub

    Public Sub New(mg As Microgrid, name As String)
        ' With a null-conditional access, a Nothing microgrid passes Nothing as the site instead
        ' of failing here.
        MyBase.New(mg?.Site, name)
        myMicrogrid = mg
    End Sub

    Public Sub New(copy As SpecifiedUnreliableFragileMicrogridEntity(Of SpecT), Optional copyUID As Boolean = False)
        ' Copies into the same microgrid as the source.
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    Public Sub New(copy As SpecifiedUnreliableFragileMicrogridEntity(Of SpecT), forMG As Microgrid, Optional copyUID As Boolean = False)
        ' The site is taken from the target microgrid, not from the source entity, and copyUID is
        ' passed on to the base copy constructor.
        MyBase.New(copy, forMG?.Site, copyUID)
        myMicrogrid = forMG
    End Sub
#End Region

End Class
