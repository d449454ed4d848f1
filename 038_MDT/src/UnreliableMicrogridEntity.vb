Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Serialization
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Events

''' <summary>
''' An ISiteEntity in the MDT domain that is not definitely operational.
''' </summary>
<Common.Util.TypeNameAttribute("unreliable microgrid entity")>
Public MustInherit Class UnreliableMicrogridEntity
    Inherits UnreliableSiteEntity
    Implements IMicrogridEntity


    ''' <summary>
    ''' Raised when Microgrid is about to change.
    ''' </summary>
    Public Event ChangingMicrogrid As EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangingMicrogrid

    ''' <summary>
    ''' Raised after Microgrid has been successfully changed.
    ''' </summary>
    Public Event AfterChangingMicrogrid As EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.AfterChangingMicrogrid

    ''' <summary>
    ''' Raised when Microgrid has changed successfully.
    ''' </summary>
    Public Event ChangedMicrogrid As EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangedMicrogrid

    ''' <summary>
    ''' Raised when Microgrid change is canceled in ChangingMicrogridd or AfterChangingMicrogrid.
    ''' </summary>
    Public Event ChangeMicrogridCanceled As EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangeMicrogridCanceled

    ''' <summary>
    ''' The Microgrid of this Entity in the MG domain.
    ''' </summary>
    Protected WithEvents myMicrogrid As Microgrid

    Public MustOverride Overloads Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install

    Public MustOverride Function CheckIsOwned(Optional errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned

    Public MustOverride Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity Implements IMicrogridEntity.Clone

    Private Const MG_ID_TAG As String = "MicrogridID"

    ''' <summary>
    ''' Microgrid is overloaded with an indexed setter that takes an IUndoPack, so the lookup
    ''' must ask for the parameterless property with Type.EmptyTypes; a lookup by name alone
    ''' would find two matches and throw AmbiguousMatchException.
    ''' </summary>
    Private Shared ReadOnly MG_PROP As PropertyInfo = GetType(UnreliableMicrogridEntity).GetProperty(NameOf(Microgrid), Type.EmptyTypes)

    ''' <summary>
    ''' The TypeName for an UnreliableMicrogridEntity.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of UnreliableMicrogridEntity)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' The Microgrid of this Entity in the MG domain.
    ''' </summary>
    Public Property Microgrid As Microgrid Implements IMicrogridEntity.Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(mg As Microgrid)
            ' The plain setter wraps each assignment in a fresh UndoPack, so every such change
            ' becomes its own undo step rather than joining a caller's batch.
            Microgrid(New UndoPack("")) = mg
        End Set
    End Property

    ''' <summary>
    ''' Sets the Microgrid of this Entity in the MG domain, recording the change in the given IUndoPack.
    ''' </summary>
    Public WriteOnly Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
        Set(mg As Microgrid)
            ' Assigning the same microgrid is a no-op: no events are raised and nothing is
            ' recorded for undo.
            If mg Is Me.Microgrid Then Return
            ' The old value is read from myMicrogrid before the change, and the description is
            ' built from the old and new microgrids. Handlers of ChangingMicrogrid and
            ' AfterChangingMicrogrid receive the change before it is committed and may cancel
            ' it, in which case ChangeMicrogridCanceled is raised.
            UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid)(Me, StringID, NameOf(IMicrogridEntity.Microgrid), myMicrogrid, mg, ChangingMicrogridEvent, AfterChangingMicrogridEvent, ChangedMicrogridEvent, ChangeMicrogridCanceledEvent, Sub(s As String) MyBase.RaisePropertyChanged(s), MG_PROP, NameOf(Microgrid), Common.Undoing.UtilFuncs.BuildChangeDescription(Of Microgrid)("microgrid", TypeName, Me.Microgrid, mg), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Whether this IGridComponent is part of a path.
    ''' </summary>
    Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
        Get
            ' Searches the microgrid's paths on every access. The result can change whenever
            ' the topology does.
            Return FindFirstPath(Microgrid, Me, True) IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' Test if this UnreliableSiteEntity could be feasibly operable.
    ''' </summary>
    ''' <param name="errLog">The log to write the problems to if they occur.</param>
    ''' <returns>The LogItemSet containing the problems found.</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' Ownership problems are added to the same log after the base usability checks, so a
        ' single log holds both sets of results.
        CheckIsOwned(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Clones this unreliable MGETy.  This Clone("MG") is not allowed - clone to a particular instance of the MGTy.
    ''' </summary>
    ''' <param name="forSite">A Site containing the MGETy to be used as the parent of the created MGETy.</param>
    ''' <param name="copyUID">Whether the new MGETy should have the same uid as this one.</param>
    ''' <returns>The cloned MGETy.</returns>
    Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
        ' Always throws. Microgrid entities must be cloned through Clone(forMG), which
        ' supplies the microgrid.
        Throw New ApplicationError("A MicrogridEntity cannot be cloned without a microgrid.")
    End Function

    ''' <summary>
    ''' Saves this object into an OutputArchiveNode.
    ''' </summary>
    ''' <param name="typeTag">A tag containing the Type of the object.</param>
    ''' <param name="into">The OutputArchiveNode to serialize into.</param>
    ''' <param name="forAppVersion">The Version of the appllication using this.</param>
    ''' <param name="errLog">The log to write to.</param>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Saving requires a microgrid. myMicrogrid must be set here, because its GUID is
        ' written under MG_ID_TAG so that the link can be restored on load.
        into.AddGuid(MG_ID_TAG, myMicrogrid.GUID)

        Return errLog
    End Function

    ''' <summary>
    ''' Creates a new UnreliableMicrogridEntity with blank name and parent.
    ''' </summary>
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Creates a new UnreliableMicrogridEntity with the given parent.
    ''' </summary>
    ''' <param name="mg">The Microgrid that is the parent of this UnreliableMicrogridEntity.</param>
    Public Sub New(mg As Microgrid)
        MyClass.New(mg, String.Empty)
    End Sub

    ''' <summary>
    ''' Creates a new UnreliableMicrogridEntity with the given parent.
    ''' </summary>
    ''' <param name="mg">The Microgrid that is the parent of this UnreliableMicrogridEntity.</param>
    ''' <param name="name">The name for this SiteXMLEntity.</param>
    Public Sub New(mg As Microgrid, name As String)
        ' The site is taken from the microgrid so the two cannot disagree. A Nothing microgrid
        ' passes Nothing as the site rather than throwing.
        MyBase.New(mg?.Site, name)
        myMicrogrid = mg
    End Sub

    ''' <summary>
    ''' Creates a clone of the given UnreliableMicrogridEntity.
    ''' </summary>
    ''' <param name="copy">The UnreliableMicrogridEntity to clone.</param>
    ''' <param name="copyUID">Whether the new UnreliableMicrogridEntity should copy its parent's UID or be given a new one.</param>
    Public Sub New(copy As UnreliableMicrogridEntity, Optional copyUID As Boolean = False)
        MyClass.New(copy, copy.Microgrid, copyUID)
    End Sub

    ''' <summary>
    ''' Creates a clone of the given UnreliableMicrogridEntity into the given parent.
    ''' </summary>
    ''' <param name="copy">The UnreliableMicrogridEntity to clone.</param>
    ''' <param name="forMG">The Microgrid that is the parent of this UnreliableMicrogridEntity.</param>
    ''' <param name="copyUID">Whether the new UnreliableMicrogridEntity should copy its parent's UID or be given a new one.</param>
    Public Sub New(copy As UnreliableMicrogridEntity, forMG As Microgrid, Optional copyUID As Boolean = False)
        ' As in the other constructor, the clone's site follows forMG, not the site of the
        ' copied entity.
        MyBase.New(copy, forMG?.Site, copyUID)
        myMicrogrid = forMG
    End Sub

End Class
