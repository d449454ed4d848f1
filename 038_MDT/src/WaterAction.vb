' WaterAction is a WaterCondition whose relation is kept at "Is", so it works as an assignment
' rather than a test. Both constructors set the relation to Is. The ChangingRelation handler
' cancels any change to another relation. CheckRelation logs an error if the relation is still not
' Is. The shared constructor builds that error's prototype in a per-class log entry manager, and
' the two log methods pass it on together with the base class entries.
Imports MDT
Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Structures
Imports Common.Units.Managed
Imports Common.Util
Imports Common.Undoing
Imports Common.Reflection

Namespace Global.MDT

    ''' <summary>
    ''' A class representing a generic action that occurs in a water network, usually to avoid an undesirable
    ''' condition.
    ''' </summary>
    <TypeName("water action")>
    Public Class WaterAction
        Inherits WaterCondition

#Region "Private Enumerations"

        ''' <summary>
        ''' Enumerates the unique errors that can occur in this class.
        ''' </summary>
        Private Enum ERRS As Integer

            ''' <summary>
            ''' The relation for this condition must be "is." 
            ''' </summary>
            RELATION_NOT_IS

        End Enum

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property TypeName As String
            Get
                Return GetTypeName(Of WaterAction)(Me, "Name")
            End Get
        End Property

#End Region

#Region "Public Methods"

        Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
            ' The copy constructor sets the relation back to Is, so a clone always starts with the
            ' assignment relation.
            Return New WaterAction(Me, copyUID)
        End Function


        Public Overrides Function CheckRelation(Optional ByVal errLog As Log = Nothing) As Log
            errLog = MyBase.CheckRelation(errLog)

            ' The type-and-ID string and the current relation fill the {0} and {1} placeholders of
            ' the RELATION_NOT_IS prototype.
            If Me.Relation <> WNTRSettings.ConditionRelationEnum.Is Then _
                LOGENTMGR.AddEntryIf(Of String)(ERRS.RELATION_NOT_IS, errLog, Driver.LogEntryRegistry,
                                                New Object() {GetTypeAndIDString(), Me.Relation})

            Return errLog
        End Function


        Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
            MyBase.GetEntryPrototypes(into)
            ' The base prototypes come first, then this class's own, so the list covers the whole
            ' inheritance chain.
            into.AddRange(LOGENTMGR.AllPrototypes)
        End Sub

        Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
            ' Shared methods cannot be overridden, so this shadows the base method and calls it
            ' directly to register the inherited entries as well.
            WaterCondition.RegisterAllLogEntries(reg)
            LOGENTMGR.RegisterAllEntries(Of String)(reg)
        End Sub

#End Region

#Region "Event Handlers"

        Private Sub me_ChangingRelation(ByVal sender As WaterCondition,
                                        ByVal args As ModifyingValueEventArgs(Of WNTRSettings.ConditionRelationEnum)) _
                                        Handles Me.ChangingRelation
            ' Cancelling here leaves the old relation in place and attaches the reason as an
            ' error, so no other relation is ever stored through the property.
            If args.NewValue <> WNTRSettings.ConditionRelationEnum.Is Then _
                args.CancelWithReason("Water actions can only use the assignment relation (Is/=)", LogCategories.Error)
        End Sub

#End Region

#Region "Log Entry Manager"

        Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(WaterAction), False)

        Shared Sub New()

            ' The prototype's two description strings match the two arguments that CheckRelation
            ' passes.
            LOGENTMGR.Prototype(ERRS.RELATION_NOT_IS) =
                MakePrototype(LogCategories.Error,
                              "The relation operator for {0} is {1}.  Water actions can only use the ""Is/="" operator",
                              "Actions are not test expressions the way conditions are. they would have no effect unless the ""Is/="" relation is used and used as an assignment operator.",
                              New String() {"The type and name of this water rule action.",
                                            "The invalid relation current in use."})

            LOGENTMGR.AssertEntityType(GetType(WaterAction))

        End Sub


#End Region

#Region "Constructors"

        Public Sub New(Optional ByVal name As String = "")
            MyBase.New(name)

            ' Is passes the ChangingRelation handler, so this assignment is never cancelled.
            Me.Relation = WNTRSettings.ConditionRelationEnum.Is

        End Sub


        Public Sub New(ByVal copy As WaterAction, Optional ByVal copyUID As Boolean = True)
            MyBase.New(copy, copyUID)

            Me.Relation = WNTRSettings.ConditionRelationEnum.Is

        End Sub

#End Region

    End Class

End Namespace
