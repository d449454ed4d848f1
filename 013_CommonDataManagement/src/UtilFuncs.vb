' Runs a property change on an entity as one undoable step. A record of the old and new value goes
' into an undo pack, and the change itself passes through Events.UtilFuncs.SimpleSetWithCallbacks
' with its changing, after-changing, changed and canceled callbacks; if the change succeeds, a
' property-changed notice is raised. Most public overloads only fill in defaults and forward, and
' each path ends in the last overload, which owns the undo-pack handling. The overloads differ in
' four ways: whether the entity name is given or taken from StringID, whether a separate issuer
' sends the events, whether an applicator is supplied, and whether the standard ModifyingValue
' argument types or caller-chosen Moding/Moded/ModCancld types are used. Because oldVal and undos
' are ByRef all the way down, the caller's own storage variable and pack variable are what reach
' that last overload.
Imports Common.Identified
Imports Common.Util.UtilFuncs
Imports Common.Undoing
Imports System.Reflection

''' <summary>
''' Holds only shared members: it is NotInheritable and its constructor is private, so it is neither
''' instantiated nor subclassed.
''' </summary>
Public NotInheritable Class UtilFuncs
#Region "ExecuteUndoablePropertyChange"
	''' <summary>
	''' For entities that carry their own ID: entity.StringID becomes the name used in the change
	''' description and the entity itself is the issuer of the events. Forwards to the named-entity
	''' overload that takes an applicator, passing Nothing as the applicator.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT As IStringIdentified, T)(
												ByVal entity As EntityT,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyingValueEventArgs(Of T)),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyingValueEventArgs(Of T)),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifiedValueWithUndoEventArgs(Of T)),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyValueCanceledEventArgs(Of T)),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, entity.StringID, propName, oldVal, newVal, Nothing, changingEvt, afterChangingEvt, changedEvt, canceledChange, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' Same as the overload above, except that the caller's applicator is kept and passed on. The
	''' name still comes from entity.StringID and the entity is still the issuer.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT As IStringIdentified, T)(
												ByVal entity As EntityT,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal applicator As UnarySub(Of T),
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyingValueEventArgs(Of T)),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyingValueEventArgs(Of T)),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifiedValueWithUndoEventArgs(Of T)),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyValueCanceledEventArgs(Of T)),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, entity.StringID, propName, oldVal, newVal, applicator, changingEvt, afterChangingEvt, changedEvt, canceledChange, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' Events are raised by a separate issuer here, so handlers receive IssuerT rather than the
	''' entity. The entity is still what the UndoablePropertyChange is built for. The name comes
	''' from entity.StringID and the applicator is Nothing.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT As IStringIdentified, IssuerT, T)(
												ByVal entity As EntityT,
												ByVal issuer As IssuerT,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyingValueEventArgs(Of T)),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyingValueEventArgs(Of T)),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifiedValueWithUndoEventArgs(Of T)),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyValueCanceledEventArgs(Of T)),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, issuer, entity.StringID, propName, oldVal, newVal, Nothing, changingEvt, afterChangingEvt, changedEvt, canceledChange, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' Issuer variant with an applicator; it changes nothing on the way through except deriving the
	''' name from entity.StringID.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT As IStringIdentified, IssuerT, T)(
												ByVal entity As EntityT,
												ByVal issuer As IssuerT,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal applicator As UnarySub(Of T),
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyingValueEventArgs(Of T)),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyingValueEventArgs(Of T)),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifiedValueWithUndoEventArgs(Of T)),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyValueCanceledEventArgs(Of T)),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, issuer, entity.StringID, propName, oldVal, newVal, applicator, changingEvt, afterChangingEvt, changedEvt, canceledChange, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' Variant with caller-chosen event-argument types. doing, doneCrtr and canceledCtr pass
	''' through untouched to SimpleSetWithCallbacks, which is where they are used. The name comes
	''' from StringID, the entity is the issuer, and no applicator is given.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT As IStringIdentified, T, Moding As Events.ReasonedCancelEventArgs, Moded As EventArgs, ModCancld As EventArgs)(
												ByVal entity As EntityT,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moding),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moding),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moded),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of EntityT, ModCancld),
												ByVal doing As Moding,
												ByVal doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
												ByVal canceledCtr As UnaryFunction(Of ModCancld, Moding),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, entity.StringID, propName, oldVal, newVal, Nothing, changingEvt, afterChangingEvt, changedEvt, canceledChange, doing, doneCrtr, canceledCtr, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' Custom-argument variant with an applicator; the name is taken from entity.StringID before
	''' forwarding.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT As IStringIdentified, T, Moding As Events.ReasonedCancelEventArgs, Moded As EventArgs, ModCancld As EventArgs)(
												ByVal entity As EntityT,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal applicator As UnarySub(Of T),
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moding),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moding),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moded),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of EntityT, ModCancld),
												ByVal doing As Moding,
												ByVal doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
												ByVal canceledCtr As UnaryFunction(Of ModCancld, Moding),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, entity.StringID, propName, oldVal, newVal, applicator, changingEvt, afterChangingEvt, changedEvt, canceledChange, doing, doneCrtr, canceledCtr, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' For entities without IStringIdentified the caller supplies the name. The entity is passed
	''' twice, so it is also the issuer, and the applicator is Nothing.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT, T)(
												ByVal entity As EntityT,
												ByVal entityName As String,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyingValueEventArgs(Of T)),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyingValueEventArgs(Of T)),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifiedValueWithUndoEventArgs(Of T)),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyValueCanceledEventArgs(Of T)),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, entity, entityName, propName, oldVal, newVal, Nothing, changingEvt, afterChangingEvt, changedEvt, canceledChange, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' Named-entity variant with an applicator; it forwards with the entity also passed as the
	''' issuer, so the IssuerT handlers see the entity.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT, T)(
												ByVal entity As EntityT,
												ByVal entityName As String,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal applicator As UnarySub(Of T),
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyingValueEventArgs(Of T)),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyingValueEventArgs(Of T)),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifiedValueWithUndoEventArgs(Of T)),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of EntityT, Events.ModifyValueCanceledEventArgs(Of T)),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, entity, entityName, propName, oldVal, newVal, applicator, changingEvt, afterChangingEvt, changedEvt, canceledChange, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' Named entity with a separate issuer and no applicator; it forwards to the next overload with
	''' Nothing as the applicator.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT, IssuerT, T)(
												ByVal entity As EntityT,
												ByVal issuer As IssuerT,
												ByVal entityName As String,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyingValueEventArgs(Of T)),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyingValueEventArgs(Of T)),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifiedValueWithUndoEventArgs(Of T)),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyValueCanceledEventArgs(Of T)),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, issuer, entityName, propName, oldVal, newVal, Nothing, changingEvt, afterChangingEvt, changedEvt, canceledChange, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester)
	End Function

	''' <summary>
	''' Hub for every overload that uses the standard ModifyingValueEventArgs,
	''' ModifiedValueWithUndoEventArgs and ModifyValueCanceledEventArgs types. It supplies these as
	''' explicit type arguments of the last overload and builds the doing argument. It also plugs in
	''' the shared DoneCreator and CanceledCreator factories.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT, IssuerT, T)(
												ByVal entity As EntityT,
												ByVal issuer As IssuerT,
												ByVal entityName As String,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal applicator As UnarySub(Of T),
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyingValueEventArgs(Of T)),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyingValueEventArgs(Of T)),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifiedValueWithUndoEventArgs(Of T)),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of IssuerT, Events.ModifyValueCanceledEventArgs(Of T)),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		' The doing argument is built from oldVal and newVal as they stand before any callback
		' runs, together with leadIn. Because the literal True is passed for addUndoPropChng, this
		' path records an UndoablePropertyChange in every call.
		Return ExecuteUndoablePropertyChange(Of EntityT, IssuerT, T, Events.ModifyingValueEventArgs(Of T), Events.ModifiedValueWithUndoEventArgs(Of T), Events.ModifyValueCanceledEventArgs(Of T))(entity, issuer, entityName, propName, oldVal, newVal, applicator, changingEvt, afterChangingEvt, changedEvt, canceledChange,
			New Events.ModifyingValueEventArgs(Of T)(oldVal, newVal, leadIn, False),
			AddressOf Events.UtilFuncs.DoneCreator(Of T), AddressOf Events.UtilFuncs.CanceledCreator(Of T), propChngRaiser, propDesc, leadIn, desc, undos, equalityTester, True)
	End Function

	''' <summary>
	''' Custom-argument variant with a named entity. The entity doubles as the issuer, the
	''' applicator is Nothing, and addUndoPropChng is passed as True.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT, T, Moding As Events.ReasonedCancelEventArgs, Moded As EventArgs, ModCancld As EventArgs)(
												ByVal entity As EntityT,
												ByVal entityName As String,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moding),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moding),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moded),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of EntityT, ModCancld),
												ByVal doing As Moding,
												ByVal doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
												ByVal canceledCtr As UnaryFunction(Of ModCancld, Moding),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, entity, entityName, propName, oldVal, newVal, Nothing, changingEvt, afterChangingEvt, changedEvt, canceledChange, doing, doneCrtr, canceledCtr, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester, True)
	End Function

	''' <summary>
	''' Custom-argument variant with a named entity and an applicator. The entity doubles as the
	''' issuer and addUndoPropChng is passed as True.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT, T, Moding As Events.ReasonedCancelEventArgs, Moded As EventArgs, ModCancld As EventArgs)(
												ByVal entity As EntityT,
												ByVal entityName As String,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal applicator As UnarySub(Of T),
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moding),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moding),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of EntityT, Moded),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of EntityT, ModCancld),
												ByVal doing As Moding,
												ByVal doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
												ByVal canceledCtr As UnaryFunction(Of ModCancld, Moding),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, entity, entityName, propName, oldVal, newVal, applicator, changingEvt, afterChangingEvt, changedEvt, canceledChange, doing, doneCrtr, canceledCtr, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester, True)
	End Function

	''' <summary>
	''' Custom-argument variant with a separate issuer and no applicator; it forwards with Nothing
	''' as the applicator and addUndoPropChng True.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT, IssuerT, T, Moding As Events.ReasonedCancelEventArgs, Moded As EventArgs, ModCancld As EventArgs)(
												ByVal entity As EntityT,
												ByVal issuer As IssuerT,
												ByVal entityName As String,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Moding),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Moding),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Moded),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of IssuerT, ModCancld),
												ByVal doing As Moding,
												ByVal doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
												ByVal canceledCtr As UnaryFunction(Of ModCancld, Moding),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing) As Events.ReasonedCancelEventArgs

		Return ExecuteUndoablePropertyChange(entity, issuer, entityName, propName, oldVal, newVal, Nothing, changingEvt, afterChangingEvt, changedEvt, canceledChange, doing, doneCrtr, canceledCtr, propChngRaiser, propDesc, leadIn, desc, undos, equalityTester, True)
	End Function

	''' <summary>
	''' Every other overload ends here. The steps run in a fixed order: make sure a pack exists,
	''' optionally record the property change, run the set through SimpleSetWithCallbacks, then
	''' either rescind the pack on cancel or raise the property-changed notice. addUndoPropChng can
	''' only be set through this overload, since all the others pass True. With False, the callbacks
	''' and the notice still run, but no UndoablePropertyChange is added here.
	''' </summary>
	Public Shared Function ExecuteUndoablePropertyChange(Of EntityT, IssuerT, T, Moding As Events.ReasonedCancelEventArgs, Moded As EventArgs, ModCancld As EventArgs)(
												ByVal entity As EntityT,
												ByVal issuer As IssuerT,
												ByVal entityName As String,
												ByVal propName As String,
												ByRef oldVal As T,
												ByVal newVal As T,
												ByVal applicator As UnarySub(Of T),
												ByVal changingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Moding),
												ByVal afterChangingEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Moding),
												ByVal changedEvt As Events.UtilFuncs.EventHandler(Of IssuerT, Moded),
												ByVal canceledChange As Events.UtilFuncs.EventHandler(Of IssuerT, ModCancld),
												ByVal doing As Moding,
												ByVal doneCrtr As TernaryFunction(Of Moded, T, T, IUndoPack),
												ByVal canceledCtr As UnaryFunction(Of ModCancld, Moding),
												ByVal propChngRaiser As UnarySub(Of String),
												ByVal propDesc As PropertyInfo,
												ByVal leadIn As String,
												Optional ByVal desc As String = "",
												Optional ByRef undos As IUndoPack = Nothing,
												Optional ByVal equalityTester As Collections.Generic.IEqualityComparer(Of T) = Nothing,
												Optional addUndoPropChng As Boolean = True) As Events.ReasonedCancelEventArgs

		' Creates a pack when the caller gave none. undos is ByRef here and in every forwarding
		' overload. So a caller who passed a variable holding Nothing finds the new pack in that
		' variable afterwards, whichever overload they called.
		If undos Is Nothing Then undos = New UndoPack("")
		' The record is added before SimpleSetWithCallbacks runs, so it is built from oldVal as it
		' stood before the set. It is added even if the change is later refused, which is why the
		' cancel branch below has to deal with the pack.
		If addUndoPropChng Then
			undos.Add(New UndoablePropertyChange(entity, propDesc, oldVal, newVal, desc))
		End If
		' The description is leadIn followed by the quoted entity name. For example, leadIn
		' "Width" and entityName "Panel1" give: Width change for "Panel1". The same pack that
		' already holds the property record is handed on, together with the optional equality
		' comparer.
		Dim args As Events.ReasonedCancelEventArgs = Events.UtilFuncs.SimpleSetWithCallbacks(issuer, oldVal, newVal, applicator,
																							 changingEvt, afterChangingEvt, changedEvt, canceledChange, doing, doneCrtr, canceledCtr,
																							 leadIn & " change for """ & entityName & """", undos, equalityTester)
		' When the returned args report Cancel, the method returns before propChngRaiser is
		' reached. So no property-changed notice goes out for a refused change.
		If args.Cancel Then
			' Rescind is called on the whole pack. That pack also holds whatever a caller-supplied
			' pack contained before this call, not just the record added above.
			undos.Rescind()
			Return args
		End If
		' Raised only after a set that was not canceled, using propName rather than propDesc. A
		' Nothing raiser just skips the notice.
		If propChngRaiser IsNot Nothing Then propChngRaiser(propName)
		' The same args object is returned on both paths, so callers read the outcome from its
		' Cancel flag either way.
		Return args
	End Function
#End Region

	''' <summary>
	''' Private, so the class is used only through its shared members.
	''' </summary>
	Private Sub New()
	End Sub
End Class
