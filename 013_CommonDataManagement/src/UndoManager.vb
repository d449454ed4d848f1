' Coordinates undoable property changes and remembers the latest undo pack for each key. Every
' public ExecuteUndoablePropertyChange overload forwards, directly or through one or two others,
' to the last one. On the way, each step fills in what its caller left out: the entity's StringID
' as its name, the entity itself as the event issuer, Nothing as applicator, and the stock
' event-argument types with their shared factories. The last overload supplies an undo pack when
' none is given, runs the change through the UtilFuncs helper, and on success stores that pack in
' a dictionary keyed by the PropertyInfo. The default property and ReleaseUndoPack read, replace,
' lazily create and remove entries of that same dictionary.
Imports System.ComponentModel
Imports System.Reflection
Imports Common.Events
Imports Common.Identified
Imports Common.Undoing
Imports Common.Util
Imports UtilFuncs = Common.Events.UtilFuncs

''' <summary>
''' Each instance owns its own map of recent packs, so packs recorded through one manager are not
''' seen through another.
''' </summary>
Public Class UndoManager
    ''' <summary>
    ''' Maps an operation key to its most recent undo pack. ExecuteUndoablePropertyChange keys
    ''' entries by the PropertyInfo it receives, while the default property accepts any object. Keys
    ''' are compared through the default comparer, that is, their own Equals and GetHashCode.
    ''' Dictionary rejects a Nothing key with an exception.
    ''' </summary>
    Private ReadOnly _recentPacks As _
        Dictionary(Of Object, IUndoPack)
    Public Sub New()
        ' 15 is only an initial capacity; the dictionary grows past it as more keys arrive.
        _recentPacks = New Dictionary(Of Object, IUndoPack)(15)
    End Sub
    ''' <summary>
    ''' Shortest form, for entities that carry a StringID. The StringID becomes the entity name, the
    ''' entity itself is the sender of all four events, and Nothing is passed as applicator. oldVal
    ''' stays ByRef through every forwarding step, so a value written to it further down reaches
    ''' this caller's variable.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT As IStringIdentified, T)(
        entity As EntityT,
        propName As String, ByRef oldVal As T, newVal As T,
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyingValueEventArgs(Of T)),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyingValueEventArgs(Of T)),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifiedValueWithUndoEventArgs(Of T)),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyValueCanceledEventArgs(Of T)),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Goes to the overload that takes an explicit entity name and applicator, and that
        ' overload then adds the entity as its own issuer.
        Return _
            ExecuteUndoablePropertyChange(entity, entity.StringID,
                                          propName, oldVal, newVal,
                                          Nothing,
                                          changingEvt,
                                          afterChangingEvt,
                                          changedEvt,
                                          canceledChange, propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function
    ''' <summary>
    ''' Same as the previous overload, except that the caller's applicator is passed along unchanged
    ''' instead of Nothing.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT As IStringIdentified, T)(
        entity As EntityT,
        propName As String, ByRef oldVal As T, newVal As T,
        applicator As UnarySub(Of T),
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyingValueEventArgs(Of T)),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyingValueEventArgs(Of T)),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifiedValueWithUndoEventArgs(Of T)),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyValueCanceledEventArgs(Of T)),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Takes the same route as the form without an applicator: StringID becomes the name, then
        ' the entity becomes its own issuer.
        Return _
            ExecuteUndoablePropertyChange(entity, entity.StringID,
                                          propName, oldVal, newVal, applicator,
                                          changingEvt, afterChangingEvt,
                                          changedEvt,
                                          canceledChange, propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function
    ''' <summary>
    ''' For changes whose events are raised on behalf of another object. Here issuer, not the
    ''' entity, is the sender type of the four handlers, while the entity still supplies its
    ''' StringID as name.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT As IStringIdentified, IssuerT, T)(
        entity As EntityT, issuer As IssuerT,
        propName As String, ByRef oldVal As T, newVal As T,
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyingValueEventArgs(Of T)),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyingValueEventArgs(Of T)),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifiedValueWithUndoEventArgs(Of T)),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyValueCanceledEventArgs(Of T)),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Skips the entity-as-issuer step and goes straight to the overload that builds the stock
        ' event arguments.
        Return _
            ExecuteUndoablePropertyChange(entity, issuer, entity.StringID,
                                          propName, oldVal, newVal,
                                          Nothing,
                                          changingEvt,
                                          afterChangingEvt,
                                          changedEvt,
                                          canceledChange, propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function
    ''' <summary>
    ''' Issuer form with an applicator; it matches the previous overload except that the applicator
    ''' is forwarded instead of Nothing.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT As IStringIdentified, IssuerT, T)(
        entity As EntityT, issuer As IssuerT,
        propName As String, ByRef oldVal As T, newVal As T,
        applicator As UnarySub(Of T),
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyingValueEventArgs(Of T)),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyingValueEventArgs(Of T)),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifiedValueWithUndoEventArgs(Of T)),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyValueCanceledEventArgs(Of T)),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Forwards to the same stock-argument overload as the issuer form above.
        Return _
            ExecuteUndoablePropertyChange(entity, issuer, entity.StringID,
                                          propName, oldVal, newVal, applicator,
                                          changingEvt, afterChangingEvt,
                                          changedEvt,
                                          canceledChange, propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function

    ''' <summary>
    ''' Generic-argument form: the caller picks the event-argument types and supplies the pre-change
    ''' args (doing) plus factories for the changed and canceled args, so no stock
    ''' ModifyingValueEventArgs is built on this path. The ReasonedCancelEventArgs constraint on
    ''' Moding gives the pre-change args a Cancel flag; Moded and ModCancld need only be EventArgs.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT As IStringIdentified, T, Moding As ReasonedCancelEventArgs,
        Moded As EventArgs, ModCancld As EventArgs)(
        entity As EntityT,
        propName As String, ByRef oldVal As T, newVal As T,
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moding),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moding),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moded),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, ModCancld),
        doing As Moding,
        doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
        canceledCtr As UnaryFunction(Of ModCancld, Moding),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Passes doing, doneCrtr and canceledCtr through untouched, with StringID as name and
        ' Nothing as applicator.
        Return _
            ExecuteUndoablePropertyChange(entity, entity.StringID,
                                          propName, oldVal, newVal,
                                          Nothing,
                                          changingEvt,
                                          afterChangingEvt,
                                          changedEvt,
                                          canceledChange, doing,
                                          doneCrtr, canceledCtr,
                                          propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function

    ''' <summary>
    ''' Same as the previous generic form, except that the caller's applicator is forwarded.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT As IStringIdentified, T, Moding As ReasonedCancelEventArgs,
        Moded As EventArgs, ModCancld As EventArgs)(
        entity As EntityT,
        propName As String, ByRef oldVal As T, newVal As T,
        applicator As UnarySub(Of T),
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moding),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moding),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moded),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, ModCancld),
        doing As Moding,
        doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
        canceledCtr As UnaryFunction(Of ModCancld, Moding),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Continues to the generic overload that takes an explicit name, and from there to the
        ' core overload.
        Return _
            ExecuteUndoablePropertyChange(entity, entity.StringID,
                                          propName, oldVal, newVal,
                                          applicator,
                                          changingEvt,
                                          afterChangingEvt,
                                          changedEvt,
                                          canceledChange, doing,
                                          doneCrtr, canceledCtr,
                                          propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function

    ''' <summary>
    ''' EntityT is unconstrained here and need not expose StringID, so the caller supplies the name.
    ''' The entity also serves as issuer.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT, T)(
        entity As EntityT, entityName As String,
        propName As String, ByRef oldVal As T, newVal As T,
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyingValueEventArgs(Of T)),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyingValueEventArgs(Of T)),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifiedValueWithUndoEventArgs(Of T)),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyValueCanceledEventArgs(Of T)),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Forwards to the issuer-and-applicator overload with the entity given twice: once as the
        ' subject and once as the event sender.
        Return _
            ExecuteUndoablePropertyChange(entity, entity, entityName,
                                          propName, oldVal, newVal,
                                          Nothing,
                                          changingEvt,
                                          afterChangingEvt,
                                          changedEvt,
                                          canceledChange, propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function
    ''' <summary>
    ''' Explicit name with an applicator; the entity again serves as its own issuer.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT, T)(
        entity As EntityT, entityName As String,
        propName As String, ByRef oldVal As T, newVal As T,
        applicator As UnarySub(Of T),
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyingValueEventArgs(Of T)),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyingValueEventArgs(Of T)),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifiedValueWithUndoEventArgs(Of T)),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of
                EntityT, ModifyValueCanceledEventArgs(Of T)),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Both the entity and the caller's applicator go on to the stock-argument bridge below.
        Return _
            ExecuteUndoablePropertyChange(entity, entity, entityName,
                                          propName, oldVal, newVal,
                                          applicator,
                                          changingEvt, afterChangingEvt,
                                          changedEvt,
                                          canceledChange, propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function
    ''' <summary>
    ''' Explicit name and explicit issuer, stock event types, and no applicator.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT, IssuerT, T)(
        entity As EntityT, issuer As IssuerT, entityName As String,
        propName As String, ByRef oldVal As T, newVal As T,
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyingValueEventArgs(Of T)),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyingValueEventArgs(Of T)),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifiedValueWithUndoEventArgs(Of T)),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyValueCanceledEventArgs(Of T)),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Supplies Nothing as applicator and reaches the bridge in a single step.
        Return _
            ExecuteUndoablePropertyChange(entity, issuer, entityName,
                                          propName, oldVal, newVal,
                                          Nothing,
                                          changingEvt,
                                          afterChangingEvt, changedEvt,
                                          canceledChange,
                                          propChngRaiser,
                                          propDesc, leadIn, desc, undos,
                                          equalityTester, addUndoPropChng)
    End Function
    ''' <summary>
    ''' Bridge between the stock path and the generic path. It fixes Moding, Moded and ModCancld to
    ''' ModifyingValueEventArgs, ModifiedValueWithUndoEventArgs and ModifyValueCanceledEventArgs of
    ''' T. It builds the pre-change args itself and plugs in the shared DoneCreator and
    ''' CanceledCreator factories. Every stock-type overload above ends here before reaching the
    ''' core overload.
    ''' </summary>
    Public Function ExecuteUndoablePropertyChange(Of
        EntityT, IssuerT, T)(
        entity As EntityT, issuer As IssuerT, entityName As String,
        propName As String, ByRef oldVal As T, newVal As T,
        applicator As UnarySub(Of T),
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyingValueEventArgs(Of T)),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyingValueEventArgs(Of T)),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifiedValueWithUndoEventArgs(Of T)),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of
                IssuerT, ModifyValueCanceledEventArgs(Of T)),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Built once from oldVal as it stands on entry, plus newVal and leadIn, and then handed on
        ' as doing. For a value type, if oldVal is 3 and newVal is 5, these args keep 3 and 5 even
        ' if oldVal is later rewritten through ByRef.
        Dim preEvtArgs As New ModifyingValueEventArgs(Of T)(
            oldVal, newVal, leadIn, False)

        ' Inside this namespace UtilFuncs alone means Common.DataManagement.UtilFuncs, ahead of
        ' the import alias, so DoneCreator and CanceledCreator are named in full, as are the
        ' delegate types from Common.Util.UtilFuncs.
        Return _
        ExecuteUndoablePropertyChange(entity, issuer, entityName,
                                      propName, oldVal, newVal, applicator,
                                      changingEvt,
                                      afterChangingEvt,
                                      changedEvt,
                                      canceledChange, preEvtArgs,
                                      New _
                                      Common.Util.UtilFuncs.TernaryFunction( _
                                          Of _
                                          Common.Events.ModifiedValueWithUndoEventArgs(Of
                                          T), _
                                          T, T, _
                                          Common.Undoing.IUndoPack) _
                                               (AddressOf Common.Events.UtilFuncs.DoneCreator),
                                      New _
                                      Common.Util.UtilFuncs.UnaryFunction( _
                                          Of _
                                          Common.Events.ModifyValueCanceledEventArgs(Of
                                          T), _
                                          Common.Events.ModifyingValueEventArgs(Of
                                          T))(
                                          AddressOf Common.Events.UtilFuncs.CanceledCreator), propChngRaiser,
                                      propDesc, leadIn, desc, undos,
                                      equalityTester, addUndoPropChng)
    End Function

    ''' <summary>
    ''' Generic-argument form with an explicit name, where the entity is also the issuer. It goes
    ''' straight to the core overload with Nothing as applicator.
    ''' </summary>
    Public Function _
        ExecuteUndoablePropertyChange(Of
            EntityT, T,
            Moding As ReasonedCancelEventArgs, Moded As EventArgs,
            ModCancld As EventArgs)(
        entity As EntityT, entityName As String,
        propName As String, ByRef oldVal As T, newVal As T,
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moding),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moding),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moded),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, ModCancld),
        doing As Moding,
        doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
        canceledCtr As UnaryFunction(Of ModCancld, Moding),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' The entity is passed both as subject and as issuer, so EntityT fills the IssuerT slot of
        ' the core overload.
        Return _
            ExecuteUndoablePropertyChange(entity, entity, entityName, propName,
                                          oldVal, newVal, Nothing,
                                          changingEvt, afterChangingEvt,
                                          changedEvt, canceledChange,
                                          doing, doneCrtr, canceledCtr,
                                          propChngRaiser, propDesc, leadIn,
                                          desc, undos, equalityTester,
                                          addUndoPropChng)
    End Function

    ''' <summary>
    ''' Same as the previous form, but with the caller's applicator.
    ''' </summary>
    Public Function _
        ExecuteUndoablePropertyChange(Of
            EntityT, T,
            Moding As ReasonedCancelEventArgs, Moded As EventArgs,
            ModCancld As EventArgs)(
        entity As EntityT, entityName As String,
        propName As String, ByRef oldVal As T, newVal As T,
        applicator As UnarySub(Of T),
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moding),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moding),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, Moded),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of EntityT, ModCancld),
        doing As Moding,
        doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
        canceledCtr As UnaryFunction(Of ModCancld, Moding),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Forwards the applicator along with doing and both factories, unchanged.
        Return _
            ExecuteUndoablePropertyChange(entity, entity, entityName, propName,
                                          oldVal, newVal, applicator,
                                          changingEvt, afterChangingEvt,
                                          changedEvt, canceledChange,
                                          doing, doneCrtr, canceledCtr,
                                          propChngRaiser, propDesc, leadIn,
                                          desc, undos, equalityTester,
                                          addUndoPropChng)
    End Function

    ''' <summary>
    ''' Fully explicit generic form except for the applicator, which becomes Nothing.
    ''' </summary>
    Public Function _
        ExecuteUndoablePropertyChange(Of
            EntityT, IssuerT, T,
            Moding As ReasonedCancelEventArgs, Moded As EventArgs,
            ModCancld As EventArgs)(
        entity As EntityT, issuer As IssuerT, entityName As String,
        propName As String, ByRef oldVal As T, newVal As T,
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of IssuerT, Moding),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of IssuerT, Moding),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of IssuerT, Moded),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of IssuerT, ModCancld),
        doing As Moding,
        doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
        canceledCtr As UnaryFunction(Of ModCancld, Moding),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Reaches the core overload directly; there is no intermediate step on this path.
        Return _
            ExecuteUndoablePropertyChange(entity, issuer, entityName, propName,
                                          oldVal, newVal, Nothing,
                                          changingEvt, afterChangingEvt,
                                          changedEvt, canceledChange,
                                          doing, doneCrtr, canceledCtr,
                                          propChngRaiser, propDesc, leadIn,
                                          desc, undos, equalityTester,
                                          addUndoPropChng)
    End Function


    ''' <summary>
    ''' Core overload that every other overload reaches, and the only one that touches _recentPacks.
    ''' It ensures an undo pack exists, lets the shared helper carry out the change with all the
    ''' event hooks, and records the pack under propDesc only when the change was not canceled.
    ''' </summary>
    Public Function _
        ExecuteUndoablePropertyChange(Of
            EntityT, IssuerT, T,
            Moding As ReasonedCancelEventArgs, Moded As EventArgs,
            ModCancld As EventArgs)(
        entity As EntityT, issuer As IssuerT, entityName As String,
        propName As String, ByRef oldVal As T, newVal As T,
        applicator As UnarySub(Of T),
        changingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of IssuerT, Moding),
        afterChangingEvt As _
            Common.Events.UtilFuncs.EventHandler(Of IssuerT, Moding),
        changedEvt As _
            Common.Events.UtilFuncs.EventHandler(Of IssuerT, Moded),
        canceledChange As _
            Common.Events.UtilFuncs.EventHandler(Of IssuerT, ModCancld),
        doing As Moding,
        doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
        canceledCtr As UnaryFunction(Of ModCancld, Moding),
        propChngRaiser As UnarySub(Of String),
        propDesc As PropertyInfo, leadIn As String,
        Optional desc As String = "",
        Optional ByRef undos As IUndoPack = Nothing,
        Optional equalityTester As IEqualityComparer(Of T) = Nothing,
        Optional addUndoPropChng As Boolean = True) As ReasonedCancelEventArgs

        ' Holds the helper's result. Its Cancel flag decides whether the pack is remembered, and
        ' the result is returned to the caller as is.
        Dim fldChngUndo As ReasonedCancelEventArgs

        ' Because undos is ByRef, a pack created here is written back through every forwarding
        ' overload to the original caller. That same instance is what gets stored below.
        If undos Is Nothing Then
            ' Built the same way as the packs the default property creates for missing keys.
            undos = New UndoPack("")
        End If

        ' At this point the helper always receives a pack that is not Nothing, together with every
        ' argument the forwarding chain gathered.
        fldChngUndo =
            UtilFuncs.ExecuteUndoablePropertyChange(
                entity, issuer, entityName, propName,
                oldVal, newVal, applicator,
                changingEvt, afterChangingEvt, changedEvt, canceledChange,
                doing, doneCrtr, canceledCtr,
                propChngRaiser,
                propDesc, leadIn, desc, undos,
                equalityTester, addUndoPropChng)

        ' Canceled changes leave the map as it was, so the indexer keeps returning the pack from
        ' the last successful change to that property. The Nothing test is needed because
        ' Dictionary throws on a Nothing key.
        If Not fldChngUndo.Cancel AndAlso propDesc IsNot Nothing Then
            ' Keying by PropertyInfo alone means that two entities changing the same property
            ' share one slot: the later successful change replaces the earlier pack.
            _recentPacks(propDesc) = undos
        End If

        ' The result comes back even when canceled, so callers can read Cancel and the reason
        ' themselves.
        Return fldChngUndo

    End Function

    ''' <summary>
    ''' Default property, so a manager is indexed directly as manager(key). A read never returns
    ''' Nothing for a missing key: a new pack is created and stored, and repeated reads give the
    ''' same instance until it is replaced or released. For example, manager(p) on an empty map
    ''' stores pack A and returns it, and a second manager(p) returns A again.
    ''' </summary>
    Default Public Property LastUndoPack(forOp As Object) As IUndoPack
        Get
            Dim ans As IUndoPack = Nothing

            ' TryGetValue fills ans only when the key exists; otherwise ans stays Nothing and is
            ' replaced below.
            If Not _recentPacks.TryGetValue(forOp, ans) Then
                ans = New UndoPack("")
                ' Storing the new pack makes later reads for the same key return this instance
                ' rather than a fresh one each time.
                _recentPacks(forOp) = ans
            End If

            Return ans
        End Get
        Set(value As IUndoPack)
            ' Overwrites any existing entry without checking it. Assigning Nothing stores Nothing,
            ' and a later read then returns Nothing as is, because TryGetValue succeeds.
            _recentPacks(forOp) = value
        End Set
    End Property

    ''' <summary>
    ''' Removes the entry for forOp and returns True if one existed, False otherwise. After a
    ''' release, the next read through the default property creates a new empty pack, so the earlier
    ''' pack can no longer be reached through this manager. For example, ReleaseUndoPack(p) returns
    ''' True, and an immediate second call returns False.
    ''' </summary>
    Public Function ReleaseUndoPack(forOp As Object) As Boolean
        Return _recentPacks.Remove(forOp)
    End Function

End Class
