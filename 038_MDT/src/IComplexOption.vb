Imports System.Numerics
Imports System.Text
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Units.Managed
Imports Common.Identified
Imports Common.Util
Imports Common.Undoing

' <summary>
' Defines interface by which complex options
' manage elements on the grid.
' </summary>
Public Interface IComplexOption
    Inherits ISiteEntity, Common.Entities.IEntity

#Region " EVENTS "

    ' === PreviousRealizationsInvalidated ===
    ' this event is fired AFTER the option has realized its existing
    ' enumeration, typically as part of a larger event getting
    ' the entire system into a prior configuration.
    Event PreviousRealizationsInvalidated As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, InvalidateRealizationsEventArgs)

#Region " ABSOLUTE TABOO LIST "

    ' === AddTabooRealization ===
    ' this indexed add event is carried out when a realization
    ' is added to the taboo list for this option.
    Event AddingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyingListEventArgs(Of String))
    ''' <summary>
    ''' AfterAddingTabooRealization shares the args type of AddingTabooRealization, and only
    ''' AddedTabooRealization carries undo information. Entries travel as String values, the
    ''' same type held by TabooRealizationTags.
    ''' </summary>
    Event AfterAddingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyingListEventArgs(Of String))
    Event AddedTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifiedListWithUndoEventArgs(Of String))
    Event AddTabooRealizationCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyListCanceledEventArgs(Of String))

    ' === RemoveTabooRealization ===
    ' this indexed add event is carried out when a reazliation
    ' is removed fromm the taboo list for this option
    Event RemovingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyingListEventArgs(Of String))
    ''' <summary>
    ''' Removal mirrors the add events, with the same String payload and the same split between
    ''' modifying, undo-bearing and cancelled args.
    ''' </summary>
    Event AfterRemovingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyingListEventArgs(Of String))
    Event RemovedTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifiedListWithUndoEventArgs(Of String))
    Event RemoveTabooRealizationCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyListCanceledEventArgs(Of String))

#End Region

#Region " APPEARANCE "

    ''' <summary>
    ''' Color changes follow the same four-event pattern, and only ChangedColor carries undo
    ''' information.
    ''' </summary>
    Event ChangingColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyingValueEventArgs(Of System.Drawing.Color))
    Event AfterChangingColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyingValueEventArgs(Of System.Drawing.Color))
    Event ChangedColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifiedValueWithUndoEventArgs(Of System.Drawing.Color))
    Event ChangeColorCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, Common.Events.ModifyValueCanceledEventArgs(Of System.Drawing.Color))

#End Region

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Gets the entity which owns this option;
    ''' if this option IS a part owned by
    ''' another option then returns that option,
    ''' otherwise returns the current microgrid.
    ''' </summary>
    ReadOnly Property Owner As Common.Entities.IEntity

    ''' <summary>
    ''' Describes the option as a whole, separate from IComplexOptionRealization.IsEmpty, which
    ''' describes a single realization.
    ''' </summary>
    ReadOnly Property IsEmpty As Boolean

    ReadOnly Property HasAnyFragility As Boolean

#Region " APPEARANCE "

    ' === COLOR === 
    ' attribute specifying the color by which the option may be displayed
    ' on the grid.
    Property Color As System.Drawing.Color

    ''' <summary>
    ''' Sets the <see cref="Color"/> to the given value -
    ''' this is used to set the value and assign an undo
    ''' operation based upon the result.
    ''' </summary>
    WriteOnly Property [Color](undos As Common.Undoing.IUndoPack) As System.Drawing.Color

    ''' <summary>
    ''' Computes the bounds of THIS OPTION AS A PART 
    ''' OF ALL OTHER OPTIONS of which it is a part - 
    ''' not the bounds that it itself might occupy.
    ''' </summary>
    Function ComputeBounds() As System.Drawing.RectangleF

#End Region

    ''' <summary>
    ''' Gets the fixed cost associated with building this element.
    ''' </summary>
    ReadOnly Property FixedCost As Decimal

#End Region

#Region " METHODS "

    ''' <summary>
    ''' WHen overriden must make any created by the option
    ''' elements into part of the current owner's object setup 
    ''' and must clear the option's internal sets to nothing.
    ''' </summary>
    Sub Unmake(Optional undos As Common.Undoing.IUndoPack = Nothing)

    ''' <summary>
    ''' This overload takes no undo pack. Use the overload below when the change has to be
    ''' reversible.
    ''' </summary>
    Sub MakeAllRealizationsTaboo()

    ''' <summary>
    ''' Takes an undo pack to record the taboo changes into.
    ''' </summary>
    Sub MakeAllRealizationsTaboo(undos As Common.Undoing.IUndoPack)

    ''' <summary>
    ''' Keyed by Integer with String values. The taboo add and remove events carry the same
    ''' String type.
    ''' </summary>
    ReadOnly Property TabooRealizationTags As Common.Databinding.IKeyedCollectionWithUndo(Of Integer, String)

    ''' <summary>
    ''' ignoreCase defaults to True, so to-do markers in the notes match regardless of case
    ''' unless False is passed.
    ''' </summary>
    Function CheckDesignOptionNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log

    ''' <summary>
    ''' Returns the size of the collection of unique realizations of 
    ''' this option, excluding the taboo list.
    ''' </summary>
    ReadOnly Property EnumeratedSize As Numerics.BigInteger

    ''' <summary>
    ''' Gets the number of realization of this option, ignoring the
    ''' taboo list.
    ''' </summary>
    ReadOnly Property FullEnumeratedSize As Numerics.BigInteger

    ''' <summary>
    ''' Like the other Check functions, this takes an optional errLog and returns a Log, so the
    ''' same log can be passed along to several checks.
    ''' </summary>
    Function CheckHasRealizations(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ''' <summary>
    ''' Checked separately from CheckHasRealizations above. Run both when validating an option.
    ''' </summary>
    Function CheckForEmptyOption(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

    ' === EMPTY REALIZATION NAME ===
    ' throughout this option, the name to be given to the "blank" or "empty"
    ' realization of this option.
    ReadOnly Property EmptyRealizationName As String

#Region " TABOO LIST "

    ' === IsTaboo ===
    ' attribute indicating if given realization name is one which the option
    ' should avoid generating as a realization
    Property IsTaboo(realization As IComplexOptionRealization) As Boolean
    ''' <summary>
    ''' Undo-recording form of IsTaboo for a realization object. It is write-only, so reads go
    ''' through the overload above.
    ''' </summary>
    WriteOnly Property IsTaboo(realization As IComplexOptionRealization, undos As Common.Undoing.IUndoPack) As Boolean

    ''' <summary>
    ''' Name-based form, which lets a realization be marked taboo by its string name without
    ''' holding the realization object.
    ''' </summary>
    Property IsTaboo(realizationName As String) As Boolean
    ''' <summary>
    ''' Undo-recording form of the name-based setter.
    ''' </summary>
    WriteOnly Property IsTaboo(realizationName As String, undos As Common.Undoing.IUndoPack) As Boolean

#End Region

    ' === EnumerateRealizations ===
    ' a function enumerate all possible realizations of this complex option.
    Function Enumerate(Optional ignoreTaboo As Boolean = True) As IReadOnlyList(Of IComplexOptionRealization)

#End Region

End Interface

''' <summary>
''' Defines the behavior of a particular realization 
''' of a given complex option used for a site.
''' </summary>
Public Interface IComplexOptionRealization
    Inherits IStringAndUniquelyIdentified

#Region " PROPERTIES "

    ''' <summary>
    ''' Bracketed because Option is a Visual Basic keyword and cannot be declared as a bare
    ''' name.
    ''' </summary>
    ReadOnly Property [Option] As IComplexOption

    ''' <summary>
    ''' Kept separate from IsEmpty below. This interface does not say that the two always agree,
    ''' so check the one the caller actually means.
    ''' </summary>
    ReadOnly Property IsTheEmptyRealization As Boolean

    ReadOnly Property IsEmpty As Boolean

    ReadOnly Property IndexInName As Integer

#End Region

#Region " METHODS "

    ''' <summary>
    ''' The defaults produce HTML with no leading tabs and a buffer width of 100. Pass
    ''' inHTML:=False for plain text.
    ''' </summary>
    Function WriteText(Optional leadTabs As Integer = 0, Optional bufWdth As Integer = 100, Optional outTxt As System.Text.StringBuilder = Nothing, Optional writeSingularHeaders As Boolean = False, Optional inHTML As Boolean = True) As System.Text.StringBuilder

#End Region

End Interface
