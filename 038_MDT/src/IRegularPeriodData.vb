Imports Common
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Tuples
Imports Common.Undoing

''' <summary>
''' Interface for an objects that has hourly load information (most likely a load object)
''' </summary>
Public Interface IRegularPeriodData
    Inherits IUniquelyIdentified

    ''' <summary>
    ''' The LoadDataList events carry a whole IListWithUndo and cover replacing the list. The
    ''' LoadDataListItem events carry a single Double and cover changing one element.
    ''' </summary>
    Event ChangedLoadDataList As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, ModifiedValueWithUndoEventArgs(Of IListWithUndo(Of Double)))
    Event AfterChangingLoadDataList As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, ModifyingValueEventArgs(Of IListWithUndo(Of Double)))
    Event ChangeLoadDataListCanceled As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, ModifyValueCanceledEventArgs(Of IListWithUndo(Of Double)))
    Event ChangingLoadDataList As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, ModifyingValueEventArgs(Of IListWithUndo(Of Double)))
    Event ChangingLoadDataListItem As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, ModifyingListValueEventArgs(Of Double))
    Event AfterChangingLoadDataListItem As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, ModifyingListValueEventArgs(Of Double))
    Event ChangedLoadDataListItem As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, ModifiedListValueWithUndoEventArgs(Of Double))
    Event ChangeLoadDataListItemCanceled As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, ModifyListValueCanceledEventArgs(Of Double))

    ReadOnly Property Owner As ILoadContainer

    '''<summary>
    ''' A list of load values for the LoadVariable. The i-th list element (where i = 0...n-1) represents the load for the i-th minute of the year (zero-based indexing).
    '''</summary>
    '''<remarks></remarks>
    Overloads Property LoadDataList As IListWithUndo(Of Double)
    ''' <summary>
    ''' Write-only overload taking an IUndoPack, so replacing the list can be undone.
    ''' </summary>
    Overloads WriteOnly Property LoadDataList(ByVal undos As IUndoPack) As IListWithUndo(Of Double)

    ReadOnly Property LoadValues As Tuple(Of Double, Double, Double)

    ''' <summary>
    ''' ndp is the new element count. At one value per minute a 365-day year needs 525600
    ''' elements, and a leap year needs 527040. defaultVal is 0.0 when omitted.
    ''' </summary>
    Function ResizeDataList(ndp As Integer, Optional defaultVal As Double = 0.0) As IListWithUndo(Of Double)

End Interface
