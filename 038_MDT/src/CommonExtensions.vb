Option Strict On
Imports System.Runtime.CompilerServices
Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' The helpers of the lower Common parts in the extension form that MDT calls them in
''' (name.FirstCharUpper, from.ExtractDouble(...), list.IsNullOrEmpty, ...). The lower parts hold them
''' as shared members of their UtilFuncs classes (ExtractIDList: DRANONO.UtilFuncs); each method here only forwards to that member.
''' </summary>
Friend Module CommonExtensions

  ''' <summary>
  ''' The Extension attribute makes the first parameter the receiver, so a hash can be built as a
  ''' chain such as h1.HashCombine(h2), with h1 passed on as val1. A call with exactly two values
  ''' always lands on this overload, because the ParamArray overload below requires a third named
  ''' value before its array.
  ''' </summary>
  <Extension()>
  Public Function HashCombine(ByVal val1 As Integer, ByVal val2 As Integer) As Integer
    ' The namespace is written out on every forward because several imported Common namespaces
    ' each have their own UtilFuncs, so a bare UtilFuncs would not name a single class here.
    Return Common.Util.UtilFuncs.HashCombine(val1, val2)
  End Function

  ''' <summary>
  ''' At least three values are needed to reach this overload. For a.HashCombine(b, c), vals arrives
  ''' as an empty array. For a.HashCombine(b, c, d, e), vals holds d and e. Every value is passed on
  ''' unchanged and in the same order.
  ''' </summary>
  <Extension()>
  Public Function HashCombine(ByVal val1 As Integer, ByVal val2 As Integer, ByVal val3 As Integer, ParamArray vals() As Integer) As Integer
    ' vals is handed on as the same array, so the Common member receives exactly the values the
    ' caller listed after val3.
    Return Common.Util.UtilFuncs.HashCombine(val1, val2, val3, vals)
  End Function

  ''' <summary>
  ''' The receiver is the string to change, as in name.FirstCharUpper(). The result is whatever
  ''' Common.Util returns; nothing here trims the text or checks it for Nothing first.
  ''' </summary>
  <Extension()>
  Public Function FirstCharUpper(ofStr As String) As String
    Return Common.Util.UtilFuncs.FirstCharUpper(ofStr)
  End Function

  ''' <summary>
  ''' This wrapper has the same shape as FirstCharUpper: a string receiver and one forwarded call,
  ''' with the result passed back untouched.
  ''' </summary>
  <Extension()>
  Public Function EachWordUpper(ofStr As String) As String
    Return Common.Util.UtilFuncs.EachWordUpper(ofStr)
  End Function

  ''' <summary>
  ''' wordIsAcronym defaults to False here and is always passed explicitly. Any default that the
  ''' Common member declares for that parameter therefore never applies through this wrapper.
  ''' </summary>
  <Extension()>
  Public Function MakeAorAnPhrase(toPrecede As String, Optional wordIsAcronym As Boolean = False) As String
    Return Common.Util.UtilFuncs.MakeAorAnPhrase(toPrecede, wordIsAcronym)
  End Function

  ''' <summary>
  ''' The receiver is an Integer, as in 3.ToOrdinal(). Negative numbers and zero go through
  ''' unchanged, so their text is decided only by Common.Util.
  ''' </summary>
  <Extension()>
  Public Function ToOrdinal(ByVal value As Integer) As String
    Return Common.Util.UtilFuncs.ToOrdinal(value)
  End Function

  ''' <summary>
  ''' This is the one wrapper that reaches Common.Numeric. That namespace is not among the Imports,
  ''' so the full name is the only way it is referred to here.
  ''' </summary>
  <Extension()>
  Public Function IsWhole(ByVal number As Double) As Boolean
    Return Common.Numeric.UtilFuncs.IsWhole(number)
  End Function

  ''' <summary>
  ''' In the first overload of each Extract pair, errLog is required, not Optional. A two-string
  ''' call such as from.ExtractObject("Name", "Node") therefore never matches this form and always
  ''' resolves to the nodeName overload. Passing Nothing as the log still selects this form.
  ''' [default] is bracketed because Default is a reserved word in Visual Basic.
  ''' </summary>
  <Extension()>
  Public Function ExtractObject(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Object, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Object
    ' nodeName and defDesc are always passed explicitly. The empty-string defaults declared on
    ' this wrapper therefore replace any defaults the Serialization member declares.
    Return Common.Serialization.UtilFuncs.ExtractObject([from], name, [default], errLog, nodeName, defDesc)
  End Function

  ''' <summary>
  ''' This form takes no default value and no log. Whatever the Serialization member does when name
  ''' is absent or unreadable reaches the caller directly, because nothing here catches an error or
  ''' substitutes a value.
  ''' </summary>
  <Extension()>
  Public Function ExtractObject(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Object
    Return Common.Serialization.UtilFuncs.ExtractObject([from], name, nodeName)
  End Function

  ''' <summary>
  ''' T is inferred from the default argument. Passing 0.5 makes T Double, and passing a Guid makes
  ''' T Guid. The result comes back already typed as T, so the call site needs no cast under Option
  ''' Strict On.
  ''' </summary>
  <Extension()>
  Public Function ExtractObject(Of T)(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As T, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As T
    Return Common.Serialization.UtilFuncs.ExtractObject(Of T)([from], name, [default], errLog, nodeName, defDesc)
  End Function

  ''' <summary>
  ''' No parameter has type T, so T cannot be inferred and callers must name it, as in
  ''' from.ExtractObject(Of Guid)("Name", "Node").
  ''' </summary>
  <Extension()>
  Public Function ExtractObject(Of T)(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As T
    Return Common.Serialization.UtilFuncs.ExtractObject(Of T)([from], name, nodeName)
  End Function

  ''' <summary>
  ''' Each typed Extract pair from here on follows the same two shapes as ExtractObject. One form
  ''' takes a typed default plus a required log, and the other takes only name and nodeName. The
  ''' return type fixes the value type at compile time.
  ''' </summary>
  <Extension()>
  Public Function ExtractInt16(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Short, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Short
    Return Common.Serialization.UtilFuncs.ExtractInt16([from], name, [default], errLog, nodeName, defDesc)
  End Function

  ''' <summary>
  ''' This is the nodeName-only Int16 form. No fallback value exists at this level, so a missing
  ''' entry is handled entirely by the Serialization member.
  ''' </summary>
  <Extension()>
  Public Function ExtractInt16(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Short
    Return Common.Serialization.UtilFuncs.ExtractInt16([from], name, nodeName)
  End Function

  ''' <summary>
  ''' This is the Int32 pair. Because errLog is required here, a call with a name, an Integer and a
  ''' Log binds to this form, not to the nodeName form below.
  ''' </summary>
  <Extension()>
  Public Function ExtractInt32(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Int32, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Int32
    Return Common.Serialization.UtilFuncs.ExtractInt32([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractInt32(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Int32
    Return Common.Serialization.UtilFuncs.ExtractInt32([from], name, nodeName)
  End Function

  ''' <summary>
  ''' This is the Int64 pair. The default is typed Int64, so the fallback keeps the full range
  ''' rather than being limited to Int32.
  ''' </summary>
  <Extension()>
  Public Function ExtractInt64(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Int64, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Int64
    Return Common.Serialization.UtilFuncs.ExtractInt64([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractInt64(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Int64
    Return Common.Serialization.UtilFuncs.ExtractInt64([from], name, nodeName)
  End Function

  ''' <summary>
  ''' This is the Single pair. Its shape matches the Double pair below, and only the value type and
  ''' the Serialization member called differ.
  ''' </summary>
  <Extension()>
  Public Function ExtractSingle(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Single, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Single
    Return Common.Serialization.UtilFuncs.ExtractSingle([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractSingle(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Single
    Return Common.Serialization.UtilFuncs.ExtractSingle([from], name, nodeName)
  End Function

  ''' <summary>
  ''' This is the Double pair. Its default-plus-log form carries the same required errLog rule as
  ''' every other typed pair.
  ''' </summary>
  <Extension()>
  Public Function ExtractDouble(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Double, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Double
    Return Common.Serialization.UtilFuncs.ExtractDouble([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractDouble(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Double
    Return Common.Serialization.UtilFuncs.ExtractDouble([from], name, nodeName)
  End Function

  ''' <summary>
  ''' This is the Decimal pair. Decimal is kept as its own overload rather than going through
  ''' ExtractDouble, so the value never passes through a Double.
  ''' </summary>
  <Extension()>
  Public Function ExtractDecimal(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Decimal, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Decimal
    Return Common.Serialization.UtilFuncs.ExtractDecimal([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractDecimal(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Decimal
    Return Common.Serialization.UtilFuncs.ExtractDecimal([from], name, nodeName)
  End Function

  ''' <summary>
  ''' This is the Boolean pair. The default is the value used in place of a missing entry only
  ''' insofar as the Serialization member does so; this wrapper passes it on unchanged.
  ''' </summary>
  <Extension()>
  Public Function ExtractBoolean(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Boolean, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Boolean
    Return Common.Serialization.UtilFuncs.ExtractBoolean([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractBoolean(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Boolean
    Return Common.Serialization.UtilFuncs.ExtractBoolean([from], name, nodeName)
  End Function

  ''' <summary>
  ''' This is the Byte pair, following the same two-form pattern as the other integer types.
  ''' </summary>
  <Extension()>
  Public Function ExtractByte(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Byte, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Byte
    Return Common.Serialization.UtilFuncs.ExtractByte([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractByte(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Byte
    Return Common.Serialization.UtilFuncs.ExtractByte([from], name, nodeName)
  End Function

  ''' <summary>
  ''' This is the Guid pair. The default Guid is handed on as given, and nothing here checks it
  ''' against any particular value.
  ''' </summary>
  <Extension()>
  Public Function ExtractGuid(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Guid, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Guid
    Return Common.Serialization.UtilFuncs.ExtractGuid([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractGuid(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Guid
    Return Common.Serialization.UtilFuncs.ExtractGuid([from], name, nodeName)
  End Function

  ''' <summary>
  ''' Both the default and nodeName are Strings in the ExtractString pair, so only the argument
  ''' count and the presence of a Log decide the overload. ("Name", "fallback", log) reaches this
  ''' form, while ("Name", "Node") reaches the next one.
  ''' </summary>
  <Extension()>
  Public Function ExtractString(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As String, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As String
    Return Common.Serialization.UtilFuncs.ExtractString([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractString(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As String
    Return Common.Serialization.UtilFuncs.ExtractString([from], name, nodeName)
  End Function

  ''' <summary>
  ''' Complex is the System.Numerics structure, which is why that namespace is imported. Its pair
  ''' follows the same shape as the other value types.
  ''' </summary>
  <Extension()>
  Public Function ExtractComplex(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Complex, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Complex
    Return Common.Serialization.UtilFuncs.ExtractComplex([from], name, [default], errLog, nodeName, defDesc)
  End Function

  <Extension()>
  Public Function ExtractComplex(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Complex
    Return Common.Serialization.UtilFuncs.ExtractComplex([from], name, nodeName)
  End Function

  ''' <summary>
  ''' An extension call compiles to a shared call, so list.IsNullOrEmpty() on a Nothing list reaches
  ''' the Collections member instead of throwing at the call site. The answer for Nothing therefore
  ''' comes from that member.
  ''' </summary>
  <Extension()>
  Public Function IsNullOrEmpty(Of T)(ByVal cont As IEnumerable(Of T)) As Boolean
    Return Common.Collections.UtilFuncs.IsNullOrEmpty(Of T)(cont)
  End Function

  ''' <summary>
  ''' This overload takes the non-generic Array type, so an array known only as Array can still be
  ''' tested. Shared-call dispatch means a Nothing array is passed on rather than failing at the
  ''' call site.
  ''' </summary>
  <Extension()>
  Public Function IsNullOrEmpty(ByVal cont As Array) As Boolean
    Return Common.Collections.UtilFuncs.IsNullOrEmpty(cont)
  End Function

  ''' <summary>
  ''' The target type IntoContT is generic with an ICollection(Of ToT) constraint, so the caller
  ''' gets back the concrete collection type it supplied. Passing a List(Of String) as tc returns a
  ''' List(Of String) that can be used or chained without a cast. c is a Converter delegate.
  ''' </summary>
  <Extension()>
  Public Function Transform(Of FromT, ToT, IntoContT As System.Collections.Generic.ICollection(Of ToT))(ByVal fc As IEnumerable(Of FromT), ByVal tc As IntoContT, ByVal c As Converter(Of FromT, ToT)) As IntoContT
    Return Common.Collections.UtilFuncs.Transform(Of FromT, ToT, IntoContT)(fc, tc, c)
  End Function

  ''' <summary>
  ''' This is the Func twin of the Converter overload above. Either delegate type can be passed as
  ''' it is, and the Collections member receives the same delegate type that was given.
  ''' </summary>
  <Extension()>
  Public Function Transform(Of FromT, ToT, IntoContT As System.Collections.Generic.ICollection(Of ToT))(ByVal fc As IEnumerable(Of FromT), ByVal tc As IntoContT, ByVal c As Func(Of FromT, ToT)) As IntoContT
    Return Common.Collections.UtilFuncs.Transform(Of FromT, ToT, IntoContT)(fc, tc, c)
  End Function

  ''' <summary>
  ''' This is the dictionary form of Transform. The source is read through IReadOnlyDictionary, and
  ''' the target is constrained to IDictionary(Of KeyT, ToT). Keys therefore keep the type KeyT, and
  ''' only the value type changes from FromT to ToT.
  ''' </summary>
  <Extension()>
  Public Function Transform(Of KeyT, FromT, ToT, IntoDictT As System.Collections.Generic.IDictionary(Of KeyT, ToT))(ByVal fd As IReadOnlyDictionary(Of KeyT, FromT), ByVal td As IntoDictT, ByVal c As Converter(Of FromT, ToT)) As IntoDictT
    Return Common.Collections.UtilFuncs.Transform(Of KeyT, FromT, ToT, IntoDictT)(fd, td, c)
  End Function

  ''' <summary>
  ''' This is the Func twin of the dictionary Transform. Apart from the delegate type it is
  ''' identical to the Converter overload above.
  ''' </summary>
  <Extension()>
  Public Function Transform(Of KeyT, FromT, ToT, IntoDictT As System.Collections.Generic.IDictionary(Of KeyT, ToT))(ByVal fd As IReadOnlyDictionary(Of KeyT, FromT), ByVal td As IntoDictT, ByVal c As Func(Of FromT, ToT)) As IntoDictT
    Return Common.Collections.UtilFuncs.Transform(Of KeyT, FromT, ToT, IntoDictT)(fd, td, c)
  End Function

  ''' <summary>
  ''' Like Transform, CopyTo returns IntoColT rather than a plain ICollection, so the caller keeps
  ''' the concrete target type in the result.
  ''' </summary>
  <Extension()>
  Public Function CopyTo(Of T, IntoColT As System.Collections.Generic.ICollection(Of T))(ByVal fc As IEnumerable(Of T), ByVal tc As IntoColT) As IntoColT
    Return Common.Collections.UtilFuncs.CopyTo(Of T, IntoColT)(fc, tc)
  End Function

  ''' <summary>
  ''' The constraint T2 As T1 lets a collection of a derived type be compared against one of its
  ''' base type with a single comparer for the base type. comparer defaults to Nothing and is passed
  ''' on as Nothing; what Nothing means is decided by the Collections member.
  ''' </summary>
  <Extension()>
  Public Function ItemListEquality(Of T1, T2 As T1)(ByVal d1 As IReadOnlyCollection(Of T1), ByVal d2 As IReadOnlyCollection(Of T2), Optional ByVal comparer As IEqualityComparer(Of T1) = Nothing) As Boolean
    Return Common.Collections.UtilFuncs.ItemListEquality(Of T1, T2)(d1, d2, comparer)
  End Function

  ''' <summary>
  ''' The receiver is ByRef, which Visual Basic allows for extension methods. If the Logging
  ''' member's parameter is also ByRef, a Log it assigns there ends up in the caller's own variable
  ''' rather than only in the returned value.
  ''' </summary>
  <Extension()>
  Public Function ValidateLog(ByRef errLog As Log) As Log
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function

  ''' <summary>
  ''' This form is the same as the one above but adds level, which is passed through unchanged to
  ''' the Logging member.
  ''' </summary>
  <Extension()>
  Public Function ValidateLog(ByRef errLog As Log, ByVal level As LoggingLevels) As Log
    Return Common.Logging.UtilFuncs.ValidateLog(errLog, level)
  End Function

  ''' <summary>
  ''' This is the third IsNullOrEmpty overload. A receiver typed exactly as Log matches it with an
  ''' identity conversion, which is preferred over the widening any collection overload would need.
  ''' </summary>
  <Extension()>
  Public Function IsNullOrEmpty(ByVal l As Log) As Boolean
    Return Common.Logging.UtilFuncs.IsNullOrEmpty(l)
  End Function

  ''' <summary>
  ''' T must be both an IEntity and a PropertyChangedBase, while ValT only needs to be an IEntity.
  ''' This simplest form of the tie takes a property name, an item name and a factory for new items.
  ''' It returns the tie object built by the Entities member.
  ''' </summary>
  <Extension()>
  Public Function TieObservableCollectionOfEntityWithUndo(Of KeyT, T As {IEntity, PropertyChangedBase},
                                                                  ValT As IEntity)(owner As T,
                                                                                   obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT),
                                                                                   propName As String, itemName As String,
                                                                                   createFunc As Func(Of ValT)) As Common.Entities.UtilFuncs.ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)
    Return Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of KeyT, T, ValT)(owner, obsList, propName, itemName, createFunc)
  End Function

  ''' <summary>
  ''' This form is the same as the one above with fromItemStr inserted before createFunc. The two
  ''' overloads differ only in argument count, so an extra string selects this one.
  ''' </summary>
  <Extension()>
  Public Function TieObservableCollectionOfEntityWithUndo(Of KeyT, T As {IEntity, PropertyChangedBase},
                                                                  ValT As IEntity)(owner As T,
                                                                                   obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT),
                                                                                   propName As String, itemName As String,
                                                                                   fromItemStr As String,
                                                                                   createFunc As Func(Of ValT)) As Common.Entities.UtilFuncs.ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)
    Return Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of KeyT, T, ValT)(owner, obsList, propName, itemName, fromItemStr, createFunc)
  End Function

  ''' <summary>
  ''' This form takes explicit handlers instead of an item name. For each of add, remove and move it
  ''' takes four handlers in a fixed order: before the change, after the before-step, after the
  ''' change with undo data, and cancelled. Handlers in the same group share delegate types, such as
  ''' addingEvt and afterAddingEvt, so swapping two of them compiles without error.
  ''' </summary>
  <Extension()>
  Public Function TieObservableCollectionOfEntityWithUndo(Of KeyT, T As {IEntity, PropertyChangedBase},
                                                                  ValT As IEntity)(owner As T,
                                                                                   obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT),
                                                                                   propName As String,
                                                                                   addingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   afterAddingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   addedEvt As Events.UtilFuncs.EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT)),
                                                                                   addCanceledEvt As Events.UtilFuncs.EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT)),
                                                                                   removingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   afterRemovingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   removedEvt As Events.UtilFuncs.EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT)),
                                                                                   removeCanceledEvt As Events.UtilFuncs.EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT)),
                                                                                   movingEvt As Events.UtilFuncs.EventHandler(Of T, MovingListItemEventArgs(Of ValT)),
                                                                                   afterMovingEvt As Events.UtilFuncs.EventHandler(Of T, MovingListItemEventArgs(Of ValT)),
                                                                                   movedEvt As Events.UtilFuncs.EventHandler(Of T, MovedListItemWithUndoEventArgs(Of ValT)),
                                                                                   moveCanceledEvt As Events.UtilFuncs.EventHandler(Of T, MoveListItemCanceledEventArgs(Of ValT)),
                                                                                   createFunc As Func(Of ValT)) As Common.Entities.UtilFuncs.ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)
    ' The handlers are passed in exactly their declared order. A reordering here would hand a
    ' handler to the wrong stage without any compile error wherever two neighbours share a
    ' delegate type.
    Return Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of KeyT, T, ValT)(owner, obsList, propName, addingEvt, afterAddingEvt, addedEvt, addCanceledEvt, removingEvt, afterRemovingEvt, removedEvt, removeCanceledEvt, movingEvt, afterMovingEvt, movedEvt, moveCanceledEvt, createFunc)
  End Function

  ''' <summary>
  ''' This is the fromItemStr variant of the handler form. fromItemStr comes right after propName,
  ''' and there is no itemName. Apart from that, the twelve handlers and createFunc follow the same
  ''' order as the overload above.
  ''' </summary>
  <Extension()>
  Public Function TieObservableCollectionOfEntityWithUndo(Of KeyT, T As {IEntity, PropertyChangedBase},
                                                                  ValT As IEntity)(owner As T,
                                                                                   obsList As ObservableKeyedBindingListWithUndo(Of KeyT, ValT),
                                                                                   propName As String, fromItemStr As String,
                                                                                   addingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   afterAddingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   addedEvt As Events.UtilFuncs.EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT)),
                                                                                   addCanceledEvt As Events.UtilFuncs.EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT)),
                                                                                   removingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   afterRemovingEvt As Events.UtilFuncs.EventHandler(Of T, ModifyingListEventArgs(Of ValT)),
                                                                                   removedEvt As Events.UtilFuncs.EventHandler(Of T, ModifiedListWithUndoEventArgs(Of ValT)),
                                                                                   removeCanceledEvt As Events.UtilFuncs.EventHandler(Of T, ModifyListCanceledEventArgs(Of ValT)),
                                                                                   movingEvt As Events.UtilFuncs.EventHandler(Of T, MovingListItemEventArgs(Of ValT)),
                                                                                   afterMovingEvt As Events.UtilFuncs.EventHandler(Of T, MovingListItemEventArgs(Of ValT)),
                                                                                   movedEvt As Events.UtilFuncs.EventHandler(Of T, MovedListItemWithUndoEventArgs(Of ValT)),
                                                                                   moveCanceledEvt As Events.UtilFuncs.EventHandler(Of T, MoveListItemCanceledEventArgs(Of ValT)),
                                                                                   createFunc As Func(Of ValT)) As Common.Entities.UtilFuncs.ObservableCollectionOfEntityWithUndoTie(Of KeyT, T, ValT)
    Return Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of KeyT, T, ValT)(owner, obsList, propName, fromItemStr, addingEvt, afterAddingEvt, addedEvt, addCanceledEvt, removingEvt, afterRemovingEvt, removedEvt, removeCanceledEvt, movingEvt, afterMovingEvt, movedEvt, moveCanceledEvt, createFunc)
  End Function

  ''' <summary>
  ''' A receiver whose static type is IEntity, or a type implementing it, binds to this overload as
  ''' the more specific one. Other receivers fall to the Object overload below.
  ''' </summary>
  <Extension()>
  Public Function GetTypeAndIDString(from As IEntity) As String
    Return Common.Entities.UtilFuncs.GetTypeAndIDString([from])
  End Function

  ''' <summary>
  ''' This overload is chosen by static type alone. An object that implements IEntity but is held in
  ''' an Object variable comes here, and the Entities member decides how it is handled.
  ''' </summary>
  <Extension()>
  Public Function GetTypeAndIDString(from As Object) As String
    Return Common.Entities.UtilFuncs.GetTypeAndIDString([from])
  End Function

  <Extension()>
  Public Function CheckNotesForToDos(fromEnts As IEnumerable(Of IEntity), Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(fromEnts, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' This entity overload of ItemListEquality is told apart from the Collections overload by the
  ''' required idMap argument. Passing a GUIDMapManager always selects it. inOrder defaults to
  ''' False.
  ''' </summary>
  <Extension()>
  Public Function ItemListEquality(Of T1 As IEntity, T2 As T1)(d1 As IReadOnlyCollection(Of T1), d2 As IReadOnlyCollection(Of T2),
                                                                   idMap As GUIDMapManager, Optional inOrder As Boolean = False) As Boolean
    Return Common.Entities.UtilFuncs.ItemListEquality(Of T1, T2)(d1, d2, idMap, inOrder)
  End Function

  ''' <summary>
  ''' This form fills a collection the caller supplies. skipNullEntries defaults to True. The
  ''' Integer result comes straight from the Identified member.
  ''' </summary>
  <Extension()>
  Public Function ExtractUIDs(Of T As IUniquelyIdentified)(ByVal fromCol As IEnumerable(Of T), ByVal into As ICollection(Of Guid), Optional ByVal skipNullEntries As Boolean = True) As Integer
    Return Common.Identified.UtilFuncs.ExtractUIDs(Of T)(fromCol, into, skipNullEntries)
  End Function

  ''' <summary>
  ''' This form creates no target of its own at this level. It returns the List(Of Guid) produced by
  ''' the Identified member, with skipNullEntries again defaulting to True.
  ''' </summary>
  <Extension()>
  Public Function ExtractUIDs(Of T As IUniquelyIdentified)(ByVal fromCol As IEnumerable(Of T), Optional ByVal skipNullEntries As Boolean = True) As System.Collections.Generic.List(Of Guid)
    Return Common.Identified.UtilFuncs.ExtractUIDs(Of T)(fromCol, skipNullEntries)
  End Function

  ''' <summary>
  ''' This is the dictionary form of ExtractUIDs. The keys are identified objects, and the values of
  ''' type ValT belong to the Guid-keyed target. Because it is a Sub, any result reaches the caller
  ''' only through into.
  ''' </summary>
  <Extension()>
  Public Sub ExtractUIDs(Of T As IUniquelyIdentified, ValT)(ByVal fromCol As IDictionary(Of T, ValT), ByVal into As IDictionary(Of Guid, ValT))
    Common.Identified.UtilFuncs.ExtractUIDs(Of T, ValT)(fromCol, into)
  End Sub

  ''' <summary>
  ''' This is the Function form of the dictionary variant. It returns the Dictionary(Of Guid, ValT)
  ''' built by the Identified member instead of filling one the caller passes in.
  ''' </summary>
  <Extension()>
  Public Function ExtractUIDs(Of T As IUniquelyIdentified, ValT)(ByVal fromCol As IDictionary(Of T, ValT)) As System.Collections.Generic.Dictionary(Of Guid, ValT)
    Return Common.Identified.UtilFuncs.ExtractUIDs(Of T, ValT)(fromCol)
  End Function

  ''' <summary>
  ''' Here errLog is Optional, unlike in the typed Extract pairs, while tag and nodeName are both
  ''' required. The result is typed only as ICollection(Of Guid), so callers cannot rely on a more
  ''' specific collection type.
  ''' </summary>
  <Extension()>
  Public Function ExtractIDList(ByVal from As IInputArchiveNode, ByVal tag As String, ByVal nodeName As String,
                                Optional errLog As Log = Nothing, Optional defDesc As String = "") As System.Collections.Generic.ICollection(Of Guid)
    Return DRANONO.UtilFuncs.ExtractIDList(from, tag, nodeName, errLog, defDesc)
  End Function

End Module
