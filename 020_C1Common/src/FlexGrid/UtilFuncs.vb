Imports C1.Win.C1FlexGrid
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Common.Util
Imports Common.Exceptions
Imports Common.Collections
Imports Common.Logging

Namespace FlexGrid
''' <summary>Provides simple utility functions for working with FlexGrid objects</summary>
''' <remarks></remarks>
Partial Public Module UtilFuncs

#Region "Constants"
  ''' <summary>This value can be passed to methods such as UpdateRowError
  ''' to indicate what the height of the tiny error icon image should be.</summary>
  ''' <remarks>This value represents 13 pixels.</remarks>
  Public Const GRID_ERROR_ICON_HEIGHT As Integer = 13
  ''' <summary>This value can be passed to methods such as UpdateRowError
  ''' to indicate what the width of the tiny error icon image should be.</summary>
  ''' <remarks>This value represents 13 pixels.</remarks>
  Public Const GRID_ERROR_ICON_WIDTH As Integer = 13
#End Region

#Region "Enum Combos"
#Region "Overloads for Enumerations as Data Sources for Grid Cells"
  'Only the second overload from each pair should be documented, to prevent
  'confusion in the auto-complete of the IDE.

  ''' <summary>Returns a string of values of Enum type enumT, prepared for use in a flex grid combo.</summary>
  ''' <param name="enumT">The type of enumeration whose values are to be listed.</param>
  ''' <param name="editable">True if the ComboBox for this column is not to be set as DropDownList.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusionFunc">An optional predicate on objects of enumT which indicates if the value should be excluded from consideration.  Values for which this returns true are excluded, and vice-versa.  Null results in no exclusions.</param>
  ''' <returns>String of list values.</returns>
  ''' <remarks></remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumComboList(enumT As Type, editable As Boolean, propName As String,
                                   exclusionFunc As Func(Of Object, Boolean)) As String
    ' The predicate receives each value boxed as Object. Nothing excludes nothing.
    Return GetEnumComboListImpl(enumT, editable, propName, exclusionFunc)
  End Function

  ''' <summary>Returns a string of values of enumT, prepared for use in a flex grid combo.</summary>
  ''' <typeparam name="T">The type of enumeration whose values are to be listed.</typeparam>
  ''' <param name="editable">True if the ComboBox for this column is not to be set as DropDownList.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusionFunc">An optional predicate on objects of enumT which indicates if the value should be excluded from consideration.  Values for which this returns true are excluded, and vice-versa.  Null results in no exclusions.</param>
  ''' <returns>String of list values.</returns>
  ''' <remarks></remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumComboList(Of T)(editable As Boolean, propName As String,
                                                exclusionFunc As Func(Of T, Boolean)) As String
    ' Nothing for exclusionFunc excludes nothing, because the Impl tests for it explicitly.
    Return GetEnumComboListImpl(GetType(T), editable, propName, exclusionFunc)
  End Function

  ''' <summary>Returns a string of values of enumT, prepared for use in a flex grid combo.</summary>
  ''' <param name="enumT">The type of enumeration whose values are to be listed.</param>
  ''' <param name="editable">True if the ComboBox for this column is not to be set as DropDownList.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusions">An optional IReadOnlyCollection containing items to exclude.  Null results in no exclusions.</param>
  ''' <returns>String of list values.</returns>
  ''' <remarks></remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumComboList(enumT As Type, Optional editable As Boolean = False,
                                         Optional propName As String = "Name",
                                         Optional exclusions As IReadOnlyCollection(Of Object) = Nothing) As String
    ' Exclusions must be values of enumT itself. A boxed enum value does not equal a plain Integer
    ' with the same number, so such entries exclude nothing.
    Return GetEnumComboListImpl(enumT, editable, propName, MakeExclusionFunc(exclusions))
  End Function

  ''' <summary>Returns a string of values of enumT, prepared for use in a flex grid combo.</summary>
  ''' <typeparam name="T">The type of enumeration whose values are to be listed.</typeparam>
  ''' <param name="editable">True if the ComboBox for this column is not to be set as DropDownList.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusions">An optional IReadOnlyCollection containing items to exclude.  Null results in no exclusions.</param>
  ''' <returns>String of list values.</returns>
  ''' <remarks>The values are sorted by their ordinal value.</remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumComboList(Of T)(Optional editable As Boolean = False,
                                           Optional propName As String = "Name",
                                           Optional exclusions As IReadOnlyCollection(Of T) = Nothing) _
                                           As String
    Return GetEnumComboListImpl(GetType(T), editable, propName, MakeExclusionFunc(exclusions))
  End Function

#End Region

#Region "Special Versions (Value Subsets)"
  'There are also special versions that allow for the grid cell value to be one of a few items rather than all items of an enumeration.
  'The main reason for these special versions is that an enumeration may have items that are used in multiple grids where each has a different subset of the values.

  ''' <summary>Returns a string of values of enumT, prepared for use in a flex grid combo.</summary>
  ''' <typeparam name="T">The type of enumeration whose values are to be listed.</typeparam>
  ''' <param name="editable">True if the ComboBox for this column is not to be set as DropDownList.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="values">The values to prepare the data for.</param>
  ''' <returns>String of list values.</returns>
  ''' <remarks>The values are in the order given by values as given.</remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumSubsetComboList(Of T)(Optional editable As Boolean = False,
                                                      Optional propName As String = "Name",
                                                      Optional values As IEnumerable(Of T) = Nothing) _
                                                                                            As String
    Dim eType = GetType(T)
    ' The subset versions do not go through the Impl methods, so they repeat the enumeration check
    ' here.
    If Not eType.IsEnum Then Throw New ApplicationError("Cannot use GetEnumComboList on a type that is not an enumeration type.")
    Dim result = If(editable, "|", "")
    If values IsNot Nothing Then
      ' Entries follow the order of values, and duplicates are not removed, unlike in
      ' GetEnumSubsetDataMap.
      For Each fld In values
        'Get the display value for this enum value
        Dim v = Common.Util.UtilFuncs.GetEnumDisplayValue(eType, fld.ToString(), propName)
        ' A Nothing display value falls back to the member name.
        If v Is Nothing Then v = fld.ToString()
        result &= v & "|"
      Next
      result = result.TrimEnd("|"c)
    End If
    Return result
  End Function

  ''' <summary>Returns a collection of key-value pairs relating enumeration values in enumT to strings for display in a dropdown list or acting as a cell value.</summary>
  ''' <param name="enumT">The type of enumeration whose values are to be listed.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusionFunc">An optional predicate on objects of enumT which indicates if the value should be excluded from consideration.  Values for which this returns true are excluded, and vice-versa.  Null results in no exclusions.</param>
  ''' <returns>Dictionary of key-value pairs.</returns>
  ''' <remarks>The pairs are sorted by their numeric value.</remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumDataMap(enumT As Type, propName As String, exclusionFunc As Func(Of Object, Boolean)) As Dictionary(Of Object, String)
    Return GetEnumDataMapImpl(enumT, propName, exclusionFunc)
  End Function

  ''' <summary>Returns a collection of key-value pairs relating enumeration values in T to strings for display in a dropdown list or acting as a cell value.</summary>
  ''' <typeparam name="T">The type of enumeration whose values are to be listed.</typeparam>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusionFunc">An optional predicate on objects of enumT which indicates if the value should be excluded from consideration.  Values for which this returns true are excluded, and vice-versa.  Null results in no exclusions.</param>
  ''' <returns>Dictionary of key-value pairs.</returns>
  ''' <remarks>The pairs are sorted by their numeric value.</remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumDataMap(Of T)(propName As String, exclusionFunc As Func(Of T, Boolean)) _
                                                                                As Dictionary(Of T, String)
    Return GetEnumDataMapImpl(GetType(T), propName, exclusionFunc)
  End Function

  ''' <summary>Returns a collection of key-value pairs relating enumeration values in enumT to strings for display in a dropdown list or acting as a cell value.</summary>
  ''' <param name="enumT">The type of enumeration whose values are to be listed.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusions">An optional IReadOnlyCollection containing items to exclude.  Null results in no exclusions.</param>
  ''' <returns>Dictionary of key-value pairs.</returns>
  ''' <remarks>The pairs are sorted by their numeric value.</remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumDataMap(enumT As Type, Optional propName As String = "Name",
                                    Optional exclusions As IReadOnlyCollection(Of Object) = Nothing) _
                                                            As Dictionary(Of Object, String)
    Return GetEnumDataMapImpl(enumT, propName, MakeExclusionFunc(exclusions))
  End Function

  ''' <summary>Returns a collection of key-value pairs relating enumeration values in T to strings for display in a dropdown list or acting as a cell value.</summary>
  ''' <typeparam name="T">The type of enumeration whose values are to be listed.</typeparam>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusions">An optional IReadOnlyCollection containing items to exclude.  Null results in no exclusions.</param>
  ''' <returns>Dictionary of key-value pairs.</returns>
  ''' <remarks>The pairs are sorted by their numeric value.</remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumDataMap(Of T)(Optional propName As String = "Name",
                                      Optional exclusions As IReadOnlyCollection(Of T) = Nothing) _
                                                            As Dictionary(Of T, String)
    Return GetEnumDataMapImpl(GetType(T), propName, MakeExclusionFunc(exclusions))
  End Function

  ''' <summary>Returns a collection of key-value pairs relating enumeration values in T to strings for display in a dropdown list or acting as a cell value.</summary>
  ''' <typeparam name="T">The type of enumeration whose values are to be listed.</typeparam>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="values">The values to prepare the data for.</param>
  ''' <returns>Dictionary of key-value pairs.</returns>
  ''' <remarks>The pairs are added to the map as the items appear in values.  Duplicates are skipped.</remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Public Function GetEnumSubsetDataMap(Of T)(Optional propName As String = "Name",
                               Optional values As IEnumerable(Of T) = Nothing) _
                                             As Dictionary(Of T, String)
    Dim eType = GetType(T)
    If Not eType.IsEnum Then Throw New ApplicationError("Cannot use GetEnumDataMap on a type that is not an enumeration type.")
    Dim result As New Dictionary(Of T, String)
    ' Nothing for values gives an empty map, not all members.
    If values IsNot Nothing Then
      For Each f In values
        ' The first occurrence keeps its position; a later duplicate is skipped rather than making
        ' Dictionary.Add throw.
        If Not result.ContainsKey(f) Then
          Dim val = Common.Util.UtilFuncs.GetEnumDisplayValue(eType, f.ToString(), propName)
          If val Is Nothing Then val = f.ToString()
          result.Add(f, val)
        End If
      Next
    End If
    Return result
  End Function
#End Region

#End Region

#Region "Row/Column Predicates"
  ''' <summary>Indicates if (col,row) identifies a column header in grid.</summary>
  ''' <param name="grid">The grid to check.</param>
  ''' <param name="col">The cell column.</param>
  ''' <param name="row">The cell row.</param>
  ''' <returns>True if and only if (col,row) is a column header.</returns>
  ''' <remarks></remarks>
  <Extension()> Public Function IsColumnHeader(grid As C1FlexGrid, col As Integer, row As Integer) As Boolean
    ' Column headers are the fixed rows across every column, fixed columns included. The top-left
    ' corner cells therefore count as both column and row headers, an overlap that
    ' ManageRightClickSelection tests for.
    Return col >= 0 AndAlso row >= 0 AndAlso col < grid.Cols.Count AndAlso row < grid.Rows.Fixed
  End Function

  ''' <summary>Indicates if (col,row) identifies a row header in grid.</summary>
  ''' <param name="grid">The grid to check.</param>
  ''' <param name="col">The cell column.</param>
  ''' <param name="row">The cell row.</param>
  ''' <returns>True if and only if (col,row) is a row header.</returns>
  ''' <remarks></remarks>
  <Extension()> Public Function IsRowHeader(grid As C1FlexGrid, col As Integer, row As Integer) As Boolean
    ' Row headers are the fixed columns across every row, header rows included.
    Return row >= 0 AndAlso col >= 0 AndAlso row < grid.Rows.Count AndAlso col < grid.Cols.Fixed
  End Function
#End Region

#Region "Grid Selection Extractors"
  ''' <summary> Returns a collection of results about the currently selected cell rows.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="wholeRowsOnly">True if the selection is valid only if at least an entire 
  ''' row is fully and contiguously selected.</param>
  ''' <returns>A collection of Row objects.</returns>
  ''' <remarks></remarks>
  <Extension()> Public Function SelectedRows(grid As C1FlexGrid, Optional wholeRowsOnly As Boolean = False) As IReadOnlyCollection(Of Row)
    'Ensure that we instantiate a LinkedList ...
    Return SelectedRows(Of LinkedList(Of Row))(grid, New LinkedList(Of Row), wholeRowsOnly)
  End Function

  ''' <summary> Returns a collection of results about the currently selected cell rows.</summary>
  ''' <typeparam name="ColT">The type of collection to build.  It will be added to 
  '''    and returned.</typeparam>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="into">The collection into which to place the selected rows.</param>
  ''' <param name="wholeRowsOnly">True if the selection is valid only if at least an entire 
  ''' row is fully and contiguously selected.</param>
  ''' <returns>An ICollection of Row objects.</returns>
  ''' <remarks></remarks>
  <Extension()> Public Function SelectedRows(Of ColT As System.Collections.Generic.ICollection(Of Row))( _
                                         grid As C1FlexGrid, into As ColT, _
                                         Optional wholeRowsOnly As Boolean = False) As ColT
    If grid.SelectionMode = SelectionModeEnum.ListBox Then
      ' ListBox-mode selections can be non-contiguous, so wholeRowsOnly is not applied here.
      For Each r As Row In grid.Rows.Selected
        into.Add(r)
      Next
      Return into
    Else
      Dim rng = grid.Selection
      ' A negative row index means there is no selection, and the collection comes back unchanged.
      If rng.r1 < 0 OrElse rng.r2 < 0 Then Return into
      ' A range counts as whole rows when it starts at or before the first scrollable column and
      ' reaches the last column. Example: with one fixed column and five columns, c1 = 1 with c2 =
      ' 4 qualifies, but c1 = 2 does not.
      If wholeRowsOnly AndAlso (rng.c1 > grid.Cols.Fixed OrElse rng.c2 < grid.Cols.Count - 1) Then Return into
      ' into is not cleared first, so rows r1 to r2 are appended to whatever it already holds.
      For ri = rng.r1 To rng.r2
        into.Add(grid.Rows(ri))
      Next
      Return into
    End If
  End Function

  ''' <summary>Returns the number of selected rows.</summary>
  ''' <param name="grid">The grid to check.</param>
  ''' <param name="wholeRowsOnly">True if only a contiguous range of whole rows is to be considered valid.</param>
  ''' <returns>The number of selected rows.</returns>
  ''' <remarks></remarks>
  <Extension()> Public Function SelectedRowCount(grid As C1FlexGrid, Optional wholeRowsOnly As Boolean = False) As Integer
    ' These tests mirror SelectedRows, so the count equals the size of that collection.
    If grid.SelectionMode = SelectionModeEnum.ListBox Then
      Return grid.Rows.Selected.Count
    Else
      Dim rng = grid.Selection
      If rng.r1 < 0 OrElse rng.r2 < 0 Then Return 0
      If wholeRowsOnly AndAlso (rng.c1 > grid.Cols.Fixed OrElse rng.c2 < grid.Cols.Count - 1) Then Return 0
      ' Example: r1 = 3 and r2 = 7 give 5 rows.
      Return rng.r2 - rng.r1 + 1
    End If
  End Function

  ''' <summary> Returns a collection of results about the check state of rows.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="colName">The name of the column to check.</param>
  ''' <param name="ckState">The valid cell to consider to be checked.</param>
  ''' <returns>An IReadOnlyCollection of Row objects.</returns>
  ''' <remarks></remarks>
  Public Function CheckedRows(grid As C1FlexGrid, colName As String,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As _
                                                                                    IReadOnlyCollection(Of Row)
    'We deliberately pass a concrete type. Otherwise, the JIT may have some
    'difficulty with the generic substitution in the nested call.
    Return CheckedRows(Of LinkedList(Of Row))(grid, New LinkedList(Of Row), colName, ckState)
  End Function

  ''' <summary> Returns a collection of results about the check state of rows.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="colIndex">The index of the column to check.</param>
  ''' <param name="ckState">The valid cell to consider to be checked.</param>
  ''' <returns>An IReadOnlyCollection of Row objects.</returns>
  ''' <remarks></remarks>
  Public Function CheckedRows(grid As C1FlexGrid, colIndex As Integer,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As _
                                   IReadOnlyCollection(Of Row)
    'We deliberately pass a concrete type. Otherwise, the JIT may have some
    'difficulty with the generic substitution in the nested call.
    Return CheckedRows(Of LinkedList(Of Row))(grid, New LinkedList(Of Row), colIndex, ckState)
  End Function

  ''' <summary> Returns a collection of results about the check state of rows.</summary>
  ''' <typeparam name="ColT">The type of collection to build.  It will be added to 
  '''    and returned.</typeparam>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="into">The collection of Row objects.</param>
  ''' <param name="colName">The name of the column to check.</param>
  ''' <param name="ckState">The valid cell to consider to be checked.</param>
  ''' <returns>An ICollection of Row objects.</returns>
  ''' <remarks></remarks>
  Public Function CheckedRows(Of ColT As System.Collections.Generic.ICollection(Of Row))( _
                                         grid As C1FlexGrid, into As ColT, _
                                         colName As String, _
                                         Optional ckState As CheckEnum = CheckEnum.Checked) As ColT
    Return CheckedRows(grid, into, grid.Cols(colName).Index, ckState)
  End Function

  ''' <summary> Returns a collection of results about the check state of rows.</summary>
  ''' <typeparam name="ColT">The type of collection to build.  It will be added to 
  '''    and returned.</typeparam>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="into">The collection of Row objects.</param>
  ''' <param name="colIndex">The index of the column to check.</param>
  ''' <param name="ckState">The valid cell to consider to be checked.</param>
  ''' <returns>An ICollection of Row objects.</returns>
  ''' <remarks></remarks>
  Public Function CheckedRows(Of ColT As System.Collections.Generic.ICollection(Of Row))( _
                                         grid As C1FlexGrid, into As ColT, _
                                         colIndex As Integer, _
                                         Optional ckState As CheckEnum = CheckEnum.Checked) As ColT
    ' Every row is tested, fixed rows included, so a header row whose cell has the given state is
    ' returned too.
    For Each r As Row In grid.Rows
      If grid.GetCellCheck(r.Index, colIndex) = ckState Then
        into.Add(r)
      End If
    Next
    Return into
  End Function

  ''' <summary> Returns the number of checked rows.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="colName">The name of the column to check.</param>
  ''' <param name="ckState">The valid cell to consider to be checked.</param>
  ''' <returns>The number of check rows.</returns>
  ''' <remarks></remarks>
  Public Function CheckedRowCount(grid As C1FlexGrid, colName As String,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As Integer
    Return CheckedRowCount(grid, grid.Cols(colName).Index, ckState)
  End Function

  ''' <summary> Returns the number of checked rows.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="colIndex">The index of the column to check.</param>
  ''' <param name="ckState">The valid cell to consider to be checked.</param>
  ''' <returns>The number of check rows.</returns>
  ''' <remarks></remarks>
  Public Function CheckedRowCount(grid As C1FlexGrid, colIndex As Integer,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As Integer
    Dim result = 0

    ' Same scan as CheckedRows, so the count matches that collection.
    For Each r As Row In grid.Rows
      If grid.GetCellCheck(r.Index, colIndex) = ckState Then
        result += 1
      End If
    Next
    Return result
  End Function
#End Region

#Region "Fully Columns Selection"
  ''' <summary>Returns a collection of selected columns.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="wholeColsOnly">True if whole columns only must be selected for the results to be considered valid.</param>
  ''' <returns>non-null collection of selected columns or an empty collection.</returns>
  ''' <remarks></remarks>
  Public Function SelectedColumns(grid As C1FlexGrid, Optional wholeColsOnly As Boolean = False) As IReadOnlyCollection(Of Column)
    'We deliberately pass a concrete type. Otherwise, the JIT may have some
    'difficulty with the generic substitution in the nested call.
    Return SelectedColumns(Of LinkedList(Of Column))(grid, New LinkedList(Of Column), wholeColsOnly)
  End Function

  ''' <summary>Builds a collection of selected columns.</summary>
  ''' <typeparam name="ColT">The type of collection to build and return.</typeparam>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="into">The collection to add to and return.</param>
  ''' <param name="wholeColsOnly">True if whole columns only must be selected for the results to be considered valid.</param>
  ''' <returns>The passed value for into.</returns>
  ''' <remarks></remarks>
  Public Function SelectedColumns(Of ColT As System.Collections.Generic.ICollection(Of Column))( _
                                         grid As C1FlexGrid, into As ColT,
                                         Optional wholeColsOnly As Boolean = False) As ColT
    'Unlike SelectedRows, the selection of "free-standing" columns is not supported.
    'The selection is a contiguous range of cells, so the columns returned are the
    'contiguous range of columns it spans.

    Dim r = grid.Selection
    ' Columns come only from the contiguous selection range; ListBox-mode row selection has no
    ' column counterpart.
    If r.c1 < 0 OrElse r.c2 < 0 Then Return into
    ' Whole columns need a range from the first data row or above down to the last row.
    If wholeColsOnly AndAlso (r.r1 > grid.Rows.Fixed OrElse r.r2 < grid.Rows.Count - 1) Then Return into
    For ci = r.c1 To r.c2
      into.Add(grid.Cols(ci))
    Next
    Return into
  End Function

  ''' <summary>Returns the number of selected columns as discussed in SelectedColumns.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="wholeColsOnly">True if the selection results are valid only if they contain whole selected columns.</param>
  ''' <returns>The number of selected columns that satisfy the criteria.</returns>
  ''' <remarks></remarks>
  Public Function SelectedColumnCount(grid As C1FlexGrid, Optional wholeColsOnly As Boolean = False) As Integer
    Dim r = grid.Selection
    If r.c1 < 0 OrElse r.c2 < 0 Then Return 0
    If wholeColsOnly AndAlso (r.r1 > grid.Rows.Fixed OrElse r.r2 < grid.Rows.Count - 1) Then Return 0
    ' Example: c1 = 2 and c2 = 4 give 3 columns.
    Return r.c2 - r.c1 + 1
  End Function
#End Region

#Region "Whole Row/Column Selection Predicates"
  ''' <summary>Determines if the given row is _In_ a whole-row selection of grid.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="row">The row to check.</param>
  ''' <returns>True if the row is at least partially selected at the spreadsheet level 
  ''' or if the row itself is selected.</returns>
  ''' <remarks></remarks>
  Public Function IsWholeRowSelected(grid As C1FlexGrid, row As Integer) As Boolean
    Return IsWholeRowSelected(grid, grid.Selection, row)
  End Function
  ''' <summary>Determines if the given row is _In_ a whole-row selection of grid.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="selection">The currently selected range of the grid.</param>
  ''' <param name="row">The row to check.</param>
  ''' <returns>True if the row is at least partially selected at the spreadsheet level
  ''' or if the row itself is selected.</returns>
  ''' <remarks>This overload may be used to avoid spurts of calls to the selection
  ''' property when this test is being called immediately before or after other 
  ''' functionality that also needs the selection property.</remarks>
  Public Function IsWholeRowSelected(grid As C1FlexGrid, selection As CellRange, row As Integer) As Boolean
    ' A row flagged Selected counts without looking at the range. Otherwise the range must cover
    ' the row and span from the first scrollable column or earlier to the last column.
    Return grid.Rows(row).Selected OrElse
           (selection.r1 <= row AndAlso selection.r2 >= row AndAlso
            selection.c1 <= grid.Cols.Fixed AndAlso selection.c2 >= grid.Cols.Count - 1)
  End Function

  ''' <summary>Determines if the given column is _In_ a whole-column selection of grid.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="col">The column to check.</param>
  ''' <returns>True if the column is at least partially selected at the spreadsheet level
  ''' or if the column itself is selected.</returns>
  ''' <remarks></remarks>
  Public Function IsWholeColumnSelected(grid As C1FlexGrid, col As Integer) As Boolean
    Return IsWholeColumnSelected(grid, grid.Selection, col)
  End Function
  ''' <summary>Determines if the given column is _In_ a whole-column selection of grid.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="selection">The currently selected range of the grid.</param>
  ''' <param name="col">The column to check.</param>
  ''' <returns>True if the column is at least partially selected at the spreadsheet level
  ''' or if the column itself is selected.</returns>
  ''' <remarks>This overload may be used to avoid spurts of calls to the selection
  ''' property when this test is being called immediately before or after other 
  ''' functionality that also needs the selection property.</remarks>
  Public Function IsWholeColumnSelected(grid As C1FlexGrid, selection As CellRange, col As Integer) As Boolean
    ' A column flagged Selected counts at once. Otherwise the range must cover it from the first
    ' data row or above to the last row.
    Return grid.Cols(col).Selected OrElse
           (selection.c1 <= col AndAlso selection.c2 >= col AndAlso
            selection.r1 <= grid.Rows.Fixed AndAlso selection.r2 >= grid.Rows.Count - 1)
  End Function
#End Region

#Region "Clip Board Manipulation"
  ''' <summary>Copies the snapshot of the entire grid into the clipboard.</summary>
  ''' <param name="grid">The grid to copy.</param>
  ''' <param name="mode">The copy mode to set for the duration of the copy.</param>
  ''' <param name="suspendUpdating">True if grid updating should be suspended and restored during the copy.</param>
  ''' <remarks>Copy mode should be a value of the ClipboardCopyMode enum.</remarks>
  Public Sub CopyAllGridData(grid As C1FlexGrid, mode As ClipboardCopyModeEnum, Optional suspendUpdating As Boolean = True)
    ' Updating is suspended so the temporary select-all and the restore are not painted.
    If suspendUpdating Then grid.BeginUpdate()
    Try
      ' Selection and scroll position are saved because selecting every cell changes both.
      Dim rng = grid.Selection
      Dim top = grid.TopRow
      Dim left = grid.LeftCol
      ' The range runs from the first data row and column to the last row and column.
      grid.Select(grid.Rows.Fixed, grid.Cols.Fixed, grid.Rows.Count - 1, grid.Cols.Count - 1)
      CopyGridData(grid, mode)
      grid.Select(rng)
      ' The scroll position is set after the selection is restored, since re-selecting may scroll
      ' the grid.
      grid.TopRow = top
      grid.LeftCol = left
    Finally
      If suspendUpdating Then grid.EndUpdate()
    End Try
  End Sub

  ''' <summary>Copies the selection in the grid using the passed copy mode.</summary>
  ''' <param name="grid">The grid to copy.</param>
  ''' <param name="mode">The copy mode to set for the duration of the copy.</param>
  ''' <remarks>Copy mode should be a value of the ClipboardCopyMode enum.</remarks>
  Public Sub CopyGridData(grid As C1FlexGrid, mode As ClipboardCopyModeEnum)
    Dim saved = grid.ClipboardCopyMode
    Try
      ' The mode is changed only around reading Clip and is restored in Finally, so the grid keeps
      ' its own setting even if the copy throws.
      grid.ClipboardCopyMode = mode
      Dim clipStr = grid.Clip
      ' When Clip is Nothing the clipboard is left as it was.
      If clipStr IsNot Nothing Then
        System.Windows.Forms.Clipboard.SetText(clipStr)
      End If
    Finally
      grid.ClipboardCopyMode = saved
    End Try
  End Sub
#End Region

#Region "Rows Manager"

  'This region contains methods for managing row indices when the indices are represented
  'as the text of the rows' caption sections.

  'Often, as in the case of summary information, these index numbers are meaningless/unnecessary.
  'Therefore, they are usually assigned the blank string of ""

  'However, in some cases, the numbering may be represented in the text.  As such the numbering
  'from 1 to N of those items will represent the total rows to summarize.  Using these methods
  'you keep the indices in sync every time a row changes (as passed in the afterEdit event handler
  'argument type RowColEventArgs) or every time the grid changes (as passed in the GridChanged
  'event handler argument type GridChangedEventArgs).

  ''' <summary>Resets the indices of all rows from the beginning of data to the end of the grid.</summary>
  ''' <param name="sender">The grid to manage.</param>
  ''' <param name="e">The event arguments triggering this call.</param>
  ''' <remarks>This method assumes that the caption of each row 
  ''' is used to store an index value which it will maintain and automatically adjust 
  ''' when rows are blanked/deleted/inserted/reordered.  If such behavior is NOT desired,
  ''' then do NOT use this method.  ApplicationError will be raised if sender is not
  ''' a C1FlexGrid.</remarks>
  Public Sub ManageRowIndices(sender As Object, e As RowColEventArgs)
    ' Renumbers from the edited row to the last row.
    ManageRowIndices(sender, e.Row)
  End Sub

  ''' <summary>Resets the indices of all rows from the beginning of data to the end of the grid.</summary>
  ''' <param name="sender">The grid to manage.</param>
  ''' <param name="e">The event arguments triggering this call.</param>
  ''' <remarks>This method assumes that the caption of each row
  ''' is used to store an index value which it will maintain and automatically adjust 
  ''' when rows are blanked/deleted/inserted/reordered.  If such behavior is NOT desired,
  ''' then do NOT use this method.  ApplicationError will be raised if sender is not
  ''' a C1FlexGrid.</remarks>
  Public Sub ManageRowIndices(sender As Object, e As GridChangedEventArgs)
    ' The first pair renumbers from e.r1 to the last row, and the next code renumbers between e.r1
    ' and e.r2 in whichever order they arrive. The last pair renumbers every data row; other change
    ' types leave the captions alone.
    If e.GridChangedType = GridChangedTypeEnum.RowAdded OrElse e.GridChangedType = GridChangedTypeEnum.RowRemoved Then
      ManageRowIndices(sender, e.r1)
    ElseIf e.GridChangedType = GridChangedTypeEnum.RowMoved Then
      ManageRowIndices(sender, Math.Min(e.r1, e.r2), Math.Max(e.r1, e.r2))
    ElseIf e.GridChangedType = GridChangedTypeEnum.GridChanged OrElse e.GridChangedType = GridChangedTypeEnum.LayoutChanged Then
      ManageRowIndices(sender)
    End If
  End Sub

  ''' <summary>Resets the indices of all rows from the beginning of data to the end of the grid.</summary>
  ''' <param name="sender">The grid to manage.</param>
  ''' <param name="fromRow">The row from which to start or -1 to begin at the first data row.</param>
  ''' <param name="toRow">The end row for which to start or -1 to end at the last row.</param>
  ''' <param name="firstVal">The value with which to reindex the first row.  Subsequent row indices are renumbered with the previous plus 1 and starting with the value of firstVal.</param>
  ''' <remarks>This method assumes that the caption of each row 
  ''' is used to store an index value which it will maintain and automatically adjust 
  ''' when rows are blanked/deleted/inserted/reordered.  If such behavior is NOT desired,
  ''' then do NOT use this method.  ApplicationError will be raised if sender is not
  ''' a C1FlexGrid.</remarks>
  Public Sub ManageRowIndices(sender As Object, Optional fromRow As Integer = -1,
                                               Optional toRow As Integer = -1, Optional firstVal As Integer = Integer.MinValue)
    Dim grid = TryCast(sender, C1FlexGrid)
    ' A sender that is not a C1FlexGrid fails with ApplicationError naming its type. The TryCast
    ' result is used only after this check.
    If Not TypeOf sender Is C1FlexGrid Then _
      Throw New ApplicationError("ManageRowIndices method of C1Common.UtilFuncs requires a C1FlexGrid as the sender argument.  Received a """ & sender.GetType().ToString & """")
    ManageRowIndices(grid, fromRow, toRow, firstVal)
  End Sub

  ''' <summary>Resets the indices of all rows from the beginning of data to the end of the grid.</summary>
  ''' <param name="grid">The grid to manage.</param>
  ''' <param name="fromRow">The row from which to start or -1 to begin at the first data row.</param>
  ''' <param name="toRow">The end row for which to start or -1 to end at the last row.</param>
  ''' <param name="firstVal">The value with which to reindex the first row.  Subsequent row indices are renumbered with the previous plus 1 and starting with the value of firstVal.</param>
  ''' <remarks>This method assumes that the caption of each row
  ''' is used to store an index value which it will maintain and automatically adjust 
  ''' when rows are blanked/deleted/inserted/reordered.  If such behavior is NOT desired,
  ''' then do NOT use this method.</remarks>
  Public Sub ManageRowIndices(grid As C1FlexGrid, Optional fromRow As Integer = -1,
                                               Optional toRow As Integer = -1, Optional firstVal As Integer = Integer.MinValue)
    'The following routine is simple enough not to use the SuspendUpdating construct.
    If fromRow = -1 Then fromRow = Math.Max(0, grid.Rows.Fixed())
    If toRow = -1 Then toRow = grid.Rows.Count - 1
    ' Integer.MinValue marks "not given", so it cannot be used as an explicit start. The default
    ' makes each caption the row's position among data rows: with one fixed row, row 5 gets "5"
    ' and the first data row "1".
    If firstVal = Integer.MinValue Then firstVal = fromRow - grid.Rows.Fixed + 1
    With grid.Rows
      ' If fromRow is past toRow nothing is renumbered. Each caption in range is rewritten, even
      ' when the number is unchanged.
      For ri = fromRow To toRow
        .Item(ri).Caption = firstVal.ToString()
        firstVal += 1
      Next
    End With
  End Sub
#End Region

#Region "Sizing"

  ''' <summary>Autosizes (and force a minimum width upon) the fixed columns in a grid.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="minWdth">An array of minimum values in pixels for the fixed columns index by column.</param>
  ''' <remarks>If more values are given than there are fixed columns, then the extras are ignored.  If there are fixed columns without corresponding minimum widths, then the last given minimum width (or 40 pixels if none was given) is used.</remarks>
  <Extension()> Public Sub AutosizeFixedColumns(grid As C1FlexGrid, ByVal ParamArray minWdth() As Integer)
    ' An empty ParamArray gives every fixed column a 40-pixel minimum.
    AutosizeFixedColumns(grid, minWdth, True)
  End Sub

  ''' <summary>Autosizes (and force a minimum width upon) the fixed columns in a grid.</summary>
  ''' <param name="grid">The grid to consider.</param>
  ''' <param name="minWdth">An array of minimum values in pixels for the fixed columns index by column.</param>
  ''' <param name="suspendUpdating">True for grid updating to be suspended and restored.</param>
  ''' <remarks>If more values are given than there are fixed columns, then the extras are ignored.  If there are fixed columns without corresponding minimum widths, then the last given minimum width (or 40 pixels if none was given) is used.</remarks>
  <Extension()> Public Sub AutosizeFixedColumns(grid As C1FlexGrid, minWdth() As Integer,
                                                   suspendUpdating As Boolean)
    ' The minimum defaults to 40 pixels and carries over, so a column without its own entry reuses
    ' the last one given. Example: {30, 60} with four fixed columns gives minimums 30, 60, 60, 60.
    Dim w = 40
    If suspendUpdating Then grid.BeginUpdate()
    Try
      With grid.Cols
        For i = 0 To .Fixed - 1
          If i < minWdth.Length Then
            w = minWdth(i)
          End If
          ' AutoSizeCol runs first and the minimum is applied afterwards, so the minimum only
          ' widens. A column already wider keeps its autosized width.
          grid.AutoSizeCol(i)
          If .Item(i).Width < w Then
            .Item(i).Width = w
          End If
        Next
      End With
    Finally
      If suspendUpdating Then grid.EndUpdate()
    End Try
  End Sub
#End Region

#Region "Bound Item extractors"
  ''' <summary>Returns the value bound to the selected row or the default value of type T if no binding is available.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="fromRow">The row index to extract the value of.</param>
  ''' <returns>The default of type T if the row is not a data row, else the bound object.</returns>
  <Extension()> Public Function GetBoundRowItem(Of T)(fromGrid As C1FlexGrid, fromRow As Integer) As T
    'Basically, if you've got a grid with a "Total Row", no row is currently selected,
    'or too few rows have caused en EndEdit event to fire, then row will be -1 and 
    'cast to TData won't work ...
    With fromGrid.Rows
      'First row that CAN correspond to a data object is after the last fixed one
      'Last row beyond that is just one past the last row of the grid ...
      If fromRow < .Fixed OrElse fromRow >= .Count Then
        ' Header rows and out-of-range indices such as -1 return the default of T instead of
        ' failing on the cast.
        Return Nothing
      Else
        ' DirectCast throws InvalidCastException when the row is bound to something other than T.
        ' For a reference type T, an unbound row gives Nothing.
        Return DirectCast(.Item(fromRow).DataSource, T)
      End If
    End With
  End Function

  ''' <summary>Returns the value bound to the selected row or the default value of type T if no binding is available.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromRow">The row index to extract the value of.</param>
  ''' <returns>nothing/null if no object is bound to the row, else the bound object.</returns>
  ''' <remarks>This method assumes that the item source bound to the grid is a 
  ''' list-like data structure of objects of type T for the bound rows of the 
  ''' grid.</remarks>
  Public Function GetBoundRowItem(Of T)(fromRow As Row) As T
    If fromRow Is Nothing Then
      Return Nothing
    Else
      Return DirectCast(fromRow.DataSource, T)
    End If
  End Function

  ''' <summary>Returns a collection of values bound to the specified rows or an empty collection if the rows don't have bindings.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromRows">A collection of Row objects to extract the values of.</param>
  ''' <param name="into">The collection to place items into, or null ensures a List is created.</param>
  ''' <returns>A collection of objects bound to the given rows.</returns>
  ''' <remarks>This method assumes that the item source bound to the grid is a 
  ''' list-like data structure of objects of type T for the bound rows of the 
  ''' grid.</remarks>
  Public Function GetBoundRowItems(Of T)(fromRows As IReadOnlyCollection(Of Row),
                                                         Optional into As ICollection(Of T) = Nothing) _
                                                          As IReadOnlyCollection(Of T)
    ' A Nothing into gets a List sized for fromRows. A given collection is appended to, not
    ' cleared.
    If into Is Nothing Then into = New List(Of T)(fromRows.Count)

    For Each r In fromRows
      Dim v = GetBoundRowItem(Of T)(r)
      ' Rows without a bound object are skipped, so the result can be shorter than fromRows.
      If v IsNot Nothing Then into.Add(v)
    Next
    Return into
  End Function

  ''' <summary>Adds the values bound to the specified rows to a collection of type ColT and returns it.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <typeparam name="ColT">The type of collection to build.  It will be added to 
  '''    and returned.</typeparam>
  ''' <param name="fromRows">A collection of Row objects to extract the values of.</param>
  ''' <param name="into">The collection to place items into, or null ensures a new ColT is created.</param>
  ''' <returns>The passed (or created) collection.</returns>
  Public Function GetBoundRowItems(Of T, ColT As {Class, ICollection(Of T), New})(fromRows As IReadOnlyCollection(Of Row),
                                                                                 into As ColT) As ColT
    If into Is Nothing Then into = New ColT()
    For Each r In fromRows
      Dim v = GetBoundRowItem(Of T)(r)
      ' As in the overload above, rows without a bound object are skipped.
      If v IsNot Nothing Then into.Add(v)
    Next
    Return into
  End Function

  ''' <summary>Returns the value bound to the current row or the default value of type T if no binding is available.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <returns>nothing/null if the current row is not a data row, else the bound object.</returns>
  ''' <remarks>This method assumes that the item source bound to the grid is a 
  ''' list-like data structure of objects of type T for the bound rows of the 
  ''' grid.</remarks>
  <Extension()> Public Function GetSelectedBoundRowItem(Of T)(fromGrid As C1FlexGrid) As T
    With fromGrid
      'Basically, if you've got a grid with a "Total Row", no row is currently selected,
      'or too few rows have caused en EndEdit event to fire, then row will be -1 and 
      'cast to TData won't work ...
      'First row that CAN correspond to a data object is after the last fixed one
      'Last row beyond that is just one past the last row of the grid ...
      If .Row < .Rows.Fixed OrElse .Row >= .Rows.Count Then
        Return Nothing
      Else
        Return DirectCast(.Rows(.Row).DataSource, T)
      End If
    End With
  End Function

  ''' <summary>Returns a collection of values bound to the selected rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="into">The collection to place items into.</param>
  ''' <returns>A collection of objects bound to the rows whose cells are selected.</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetSelectedBoundRowItems(Of T)( _
                                      fromGrid As C1FlexGrid, into As ICollection(Of T),
                                      Optional wholeRowsOnly As Boolean = True) _
                                                     As IReadOnlyCollection(Of T)
    ' wholeRowsOnly defaults to True here, unlike in SelectedRows, so a partial-column selection
    ' yields no items.
    Return GetBoundRowItems(Of T)(SelectedRows(fromGrid, wholeRowsOnly), into)
  End Function

  ''' <summary>Returns a collection of values bound to the selected rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <typeparam name="ColT">The type of collection to build.  It will be added to 
  '''    and returned.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="into">The collection to place items into.</param>
  ''' <returns>The passed collection value.</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetSelectedBoundRowItems(Of T, ColT As {Class, ICollection(Of T), New})(
                          fromGrid As C1FlexGrid, into As ColT, Optional wholeRowsOnly As Boolean = True) As ColT
    Return GetBoundRowItems(Of T, ColT)(SelectedRows(fromGrid, wholeRowsOnly), into)
  End Function

  ''' <summary>Returns a collection of values bound to the selected rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <returns>The linked list built of the bound objects.</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetSelectedBoundRowItems(Of T)(
                          fromGrid As C1FlexGrid, Optional wholeRowsOnly As Boolean = True) As IReadOnlyCollection(Of T)
    Return GetBoundRowItems(Of T, LinkedList(Of T))(SelectedRows(fromGrid, wholeRowsOnly), Nothing)
  End Function

  ''' <summary>Returns a collection of values bound to the checked rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="into">The collection to place items into or null.</param>
  ''' <param name="colName">The name of the column to check.</param>
  ''' <param name="ckState">The value currently indicating a checked state for the cells.</param>
  ''' <returns>A collection of objects bound to the rows with checked cells,</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetCheckedBoundRowItems(Of T)(fromGrid As C1FlexGrid, into As ICollection(Of T), colName As String,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As IReadOnlyCollection(Of T)
    ' CheckedRows includes fixed rows; they drop out here only when they have no bound object.
    Return GetBoundRowItems(Of T)(CheckedRows(fromGrid, colName, ckState), into)
  End Function

  ''' <summary>Returns a collection of values bound to the checked rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="into">The collection to place items into or null.</param>
  ''' <param name="colIndex">The index of the column to check.</param>
  ''' <param name="ckState">The value currently indicating a checked state for the cells.</param>
  ''' <returns>A collection of objects bound to the rows with checked cells,</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetCheckedBoundRowItems(Of T)(fromGrid As C1FlexGrid, into As ICollection(Of T), colIndex As Integer,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As IReadOnlyCollection(Of T)
    Return GetBoundRowItems(Of T)(CheckedRows(fromGrid, colIndex, ckState), into)
  End Function

  ''' <summary>Returns a collection of values bound to the checked rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <typeparam name="ColT">The type of collection the results should be placed into.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="into">The collection to place items into.</param>
  ''' <param name="colName">The name of the column to check.</param>
  ''' <param name="ckState">The value currently indicating a checked state for the cells.</param>
  ''' <returns>A collection of objects bound to the rows with checked cells,</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetCheckedBoundRowItems(Of T, ColT As {Class, ICollection(Of T), New})(fromGrid As C1FlexGrid, into As ColT, colName As String,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As ColT
    Return GetBoundRowItems(Of T, ColT)(CheckedRows(fromGrid, colName, ckState), into)
  End Function

  ''' <summary>Returns a collection of values bound to the checked rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <typeparam name="ColT">The type of collection the results should be placed into.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="into">The collection to place items into.</param>
  ''' <param name="colIndex">The index of the column to check.</param>
  ''' <param name="ckState">The value currently indicating a checked state for the cells.</param>
  ''' <returns>A collection of objects bound to the rows with checked cells,</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetCheckedBoundRowItems(Of T, ColT As {Class, ICollection(Of T), New})(fromGrid As C1FlexGrid, into As ColT, colIndex As Integer,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As ColT
    Return GetBoundRowItems(Of T, ColT)(CheckedRows(fromGrid, colIndex, ckState), into)
  End Function

  ''' <summary>Returns a collection of values bound to the checked rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="colName">The name of the column to check.</param>
  ''' <param name="ckState">The value currently indicating a checked state for the cells.</param>
  ''' <returns>The new collection of bound objects.</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetCheckedBoundRowItems(Of T)(fromGrid As C1FlexGrid, colName As String,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As IReadOnlyCollection(Of T)
    Return GetBoundRowItems(Of T, LinkedList(Of T))(CheckedRows(fromGrid, colName, ckState), Nothing)
  End Function

  ''' <summary>Returns a collection of values bound to the checked rows or an empty collection if the rows don't contain data objects for reasons specified in the remarks.</summary>
  ''' <typeparam name="T">The type of object expected to be bound to the rows of the grid.</typeparam>
  ''' <param name="fromGrid">The grid to extract from.</param>
  ''' <param name="colIndex">The index of the column to check.</param>
  ''' <param name="ckState">The value currently indicating a checked state for the cells.</param>
  ''' <returns>A collection of objects bound to the rows with checked cells,</returns>
  ''' <remarks>The bindings are not returned if no object is bound to the row.
  ''' This method assumes that the item 
  ''' source bound to the grid is a list-like data structure of objects of type T for 
  ''' the bound rows of the grid.</remarks>
  <Extension()> Public Function GetCheckedBoundRowItems(Of T)(fromGrid As C1FlexGrid, colIndex As Integer,
                                   Optional ckState As CheckEnum = CheckEnum.Checked) As IReadOnlyCollection(Of T)
    Return GetBoundRowItems(Of T, LinkedList(Of T))(CheckedRows(fromGrid, colIndex, ckState), Nothing)
  End Function

#End Region

#Region "Repeated Pasting"
  ''' <summary> This method creates a new instance of GridPastedDataTrimmer that trims
  '''  line breaks off of text pasted into the editor of any of the columns specified.</summary>
  ''' <param name="grid">The grid to whose pasted data to trim.</param>
  ''' <param name="cols">The set of columns for which to trim System.Strings when pasting into them.</param>
  ''' <returns>The Instance of GridPastedDataTrimmer that handles future activity for this mixin.</returns>
  ''' <remarks>Calling Detach stops the instance from performing its functions.
  ''' An empty set of columns applies the trimming to all columns.</remarks>
  <Extension()> Public Function RegisterGridForTrimOnPaste(grid As C1FlexGrid, cols As HashSet(Of String)) As GridPastedDataTrimmer
    Return New GridPastedDataTrimmer(grid, cols)
  End Function

  ''' <summary> This method creates a new instance of GridPastedDataTrimmer that trims
  '''  the characters specified in trimWhat off the beginning and end of text pasted
  '''  into the editor of any of the columns specified.</summary>
  ''' <param name="grid">The grid to whose pasted data to trim.</param>
  ''' <param name="trimWhat">The set of characters to trim from System.String entries being pasted into cells.</param>
  ''' <param name="cols">The set of columns for which to trim System.Strings when pasting into them.</param>
  ''' <returns>The Instance of GridPastedDataTrimmer that handles future activity for this mixin.</returns>
  ''' <remarks>Calling Detach stops the instance from performing its functions.
  ''' An empty set of columns applies the trimming to all columns.</remarks>
  <Extension()> Public Function RegisterGridForTrimOnPaste(grid As C1FlexGrid, trimWhat As Char(),
                                       cols As HashSet(Of String)) As GridPastedDataTrimmer
    Return New GridPastedDataTrimmer(grid, trimWhat, cols)
  End Function

  ''' <summary> This method creates a new instance of GridPastedDataTrimmer that trims
  '''  line breaks off of text pasted into the editor of any of the columns specified.</summary>
  ''' <param name="grid">The grid to whose pasted data to trim.</param>
  ''' <param name="cols">The set of columns for which to trim System.Strings when pasting into them.</param>
  ''' <returns>The Instance of GridPastedDataTrimmer that handles future activity for this mixin.</returns>
  ''' <remarks>Calling Detach stops the instance from performing its functions.
  ''' An empty set of columns applies the trimming to all columns.</remarks>
  <Extension()> Public Function RegisterGridForTrimOnPaste(grid As C1FlexGrid,
                                       ParamArray cols As String()) As GridPastedDataTrimmer
    Return New GridPastedDataTrimmer(grid, cols)
  End Function
  ''' <summary> This method creates a new instance of GridPastedDataTrimmer that trims
  '''  the characters specified in trimWhat off the beginning and end of text pasted
  '''  into the editor of any of the columns specified.</summary>
  ''' <param name="grid">The grid to whose pasted data to trim.</param>
  ''' <param name="trimWhat">The set of characters to trim from System.String entries being pasted into cells.</param>
  ''' <param name="cols">The set of columns for which to trim System.Strings when pasting into them.</param>
  ''' <returns>The Instance of GridPastedDataTrimmer that handles future activity for this mixin.</returns>
  ''' <remarks>Calling Detach stops the instance from performing its functions.
  ''' An empty set of columns applies the trimming to all columns.</remarks>
  <Extension()> Public Function RegisterGridForTrimOnPaste(grid As C1FlexGrid, trimWhat As Char(),
                                       ParamArray cols As String()) As GridPastedDataTrimmer
    Return New GridPastedDataTrimmer(grid, trimWhat, cols)
  End Function

  ''' <summary>Defines a class whose instance handles ensuring that pasted data is trimmed in cells of a C1FlexGrid whose name is specified.</summary>
  ''' <remarks></remarks>
  Public Class GridPastedDataTrimmer
    ''' <summary>Passed as the characters to trim, trims whitespace.</summary>
    Public Shared ReadOnly ALL_WHITE() As Char = Nothing
    ''' <summary>Contains CrLf.</summary>
    Public Shared ReadOnly NEWLINES() As Char = vbCrLf.ToCharArray()
#Region "Fields"

    ''' <summary>
    ''' Detach relies on this being WithEvents: setting the field to Nothing unhooks KeyDownEdit and
    ''' KeyUpEdit.
    ''' </summary>
    Private WithEvents myGrid As C1FlexGrid
    ''' <summary>Contains the set of columns for which pasted data is to be trimmed.</summary>
    Private ReadOnly _colsToTrim As HashSet(Of String)
    ''' <summary>
    ''' Nothing here means white space is trimmed, as with ALL_WHITE.
    ''' </summary>
    Private _trimChars() As Char = Nothing
    ''' <summary>Represents whether or not a key down event was handled indicating that pasted data was received.</summary>
    Private _pasting As Boolean = False
#End Region
#Region "Properties"
    Public ReadOnly Property Grid() As C1FlexGrid
      Get
        Return myGrid
      End Get
    End Property
    ''' <summary>Get the names of columns that are currently flagged for trimming of pasted data.</summary>
    Public ReadOnly Property TrimmedColumnNames() As ICollection(Of String)
      Get
        ' This is the live set, not a copy, so adding or removing names changes which columns are
        ' trimmed. After the HashSet constructor it is also the caller's own set.
        Return _colsToTrim
      End Get
    End Property


    ''' <summary>Gets or sets the characters trimmed from pasted text.</summary>
    Public Property TrimChars() As Char()
      Get
        Return _trimChars
      End Get
      Set(value As Char())
        _trimChars = value
      End Set
    End Property
#End Region
#Region "Methods"
    Public Sub Detach()
      ' Unhooks the edit handlers; Grid returns Nothing afterwards.
      myGrid = Nothing
    End Sub
    ''' <summary>Catch the control-v coming in and set _pasting accordingly.</summary>
    Private Sub grid_KeyDownEdit(sender As Object, e As C1.Win.C1FlexGrid.KeyEditEventArgs) Handles myGrid.KeyDownEdit
      ' Ctrl+V in a text box editor of a trimmed column is only noted here and marked handled. The
      ' pasted text is written on key release in grid_KeyUpEdit.
      If e.Control AndAlso e.KeyCode = Keys.V AndAlso TypeOf myGrid.Editor Is TextBox AndAlso
         ((_colsToTrim.Count <= 0) OrElse (_colsToTrim.Contains(GetColumnName(e.Col)))) Then
        _pasting = True
        e.Handled = True
      End If
    End Sub

    Private Sub grid_KeyUpEdit(sender As Object, e As C1.Win.C1FlexGrid.KeyEditEventArgs) Handles myGrid.KeyUpEdit

      ' The flag is cleared only when text is actually written in the branch below.
      If _pasting Then
        'Whether we are trimming for all columns or just selected ones:
        If (_colsToTrim.Count <= 0) OrElse (_colsToTrim.Contains(GetColumnName(e.Col))) Then
          ' With an empty column set trimming applies everywhere, and the OrElse above keeps
          ' GetColumnName and its range check from running. Only a TextBox editor is handled;
          ' other editor types are left as they are.
          Dim box = TryCast(myGrid.Editor, TextBox)
          If box IsNot Nothing Then

            ' The editor's whole text is replaced by the trimmed clipboard text, not inserted at
            ' the caret. If the clipboard holds no text, GetText gives an empty string and the
            ' editor is cleared.
            box.Text = My.Computer.Clipboard.GetText().Trim(_trimChars)
            ' The caret goes to the end with nothing selected.
            box.SelectionStart = box.Text.Length
            box.SelectionLength = 0
            e.Handled = True
            _pasting = False
          End If
        End If
      End If
    End Sub

    ''' <summary>Verifies then returns name of the column.</summary>
    ''' <param name="index">Column index.</param>
    ''' <returns>Column name.</returns>
    ''' <remarks></remarks>
    Private Function GetColumnName(index As Integer) As String
      VerifyColumn(index)
      Return myGrid.Cols.Item(index).Name
    End Function
    ''' <summary>Throws an ApplicationError exception if the index does not represent a valid column index in the grid.</summary>
    ''' <param name="index">The numeric column index to check.</param>
    ''' <remarks>This method throws ApplicationError.</remarks>
    Private Sub VerifyColumn(index As Integer)
      ' The event's column index is checked before Cols.Item is read, so a bad index fails with a
      ' message naming the grid.
      If index < 0 OrElse index >= myGrid.Cols.Count Then _
        Throw New ApplicationError("An attempt was made to trim-on-paste for column #" & index & " of grid " & myGrid.Name &
                                   " which is not a valid column index")
    End Sub
#End Region

#Region "Constructors"
    ''' <summary> Constructor; given the set of columns, begin watching for keyboard pasting
    ''' and so "clean" incoming data by trimming line breaks.</summary>
    ''' <param name="grid">The grid to whose pasted data to trim.</param>
    ''' <param name="colsToTrim">The columns of grid to perform the aforementioned operation over.</param>
    ''' <remarks></remarks>
    Public Sub New(grid As C1FlexGrid, colsToTrim As HashSet(Of String))
      ' Trims CR and LF by default.
      Me.New(grid, NEWLINES, colsToTrim)
    End Sub
    ''' <summary> Constructor; given the set of columns and a character set to trim, 
    ''' begin watching for keyboard pasting and so "clean" incoming data by trimming
    ''' those characters.</summary>
    ''' <param name="grid">The grid to whose pasted data to trim.</param>
    ''' <param name="toTrim">The characters from the start and end of each input to trim.</param>
    ''' <param name="colsToTrim">The columns of grid to perform the aforementioned operation over.</param>
    ''' <remarks></remarks>
    Public Sub New(grid As C1FlexGrid, toTrim As Char(), colsToTrim As HashSet(Of String))
      myGrid = grid
      ' The caller's set is kept as is, not copied, so later changes to it apply to this trimmer.
      _colsToTrim = colsToTrim
      _trimChars = toTrim
    End Sub

    ''' <summary> Constructor; given the columns, begin watching for keyboard pasting
    ''' and so "clean" incoming data by trimming line breaks.</summary>
    ''' <param name="grid">The grid to whose pasted data to trim.</param>
    ''' <param name="colsToTrim">The columns of grid to perform the aforementioned operation over.</param>
    ''' <remarks></remarks>
    Public Sub New(grid As C1FlexGrid, ParamArray colsToTrim() As String)
      Me.New(grid, NEWLINES, colsToTrim)
    End Sub
    ''' <summary> Constructor; given the columns and a character set to trim, 
    ''' begin watching for keyboard pasting and so "clean" incoming data by trimming
    ''' those characters.</summary>
    ''' <param name="grid">The grid to whose pasted data to trim.</param>
    ''' <param name="toTrim">The characters from the start and end of each input to trim.</param>
    ''' <param name="colsToTrim">The columns of grid to perform the aforementioned operation over.</param>
    ''' <remarks></remarks>
    Public Sub New(grid As C1FlexGrid, toTrim As Char(), ParamArray colsToTrim() As String)
      myGrid = grid
      ' Here the names are copied into a new set. An empty list gives an empty set, which trims in
      ' every column.
      _colsToTrim = New HashSet(Of String)(colsToTrim)
      _trimChars = toTrim
    End Sub
#End Region
  End Class

#End Region
#Region "Smart Number Formatting"
  ''' <summary> This method creates a new instance of GridSmartNumberFormatter for all
  ''' Double columns of grid with the maximum permitted non-zero digits and the
  ''' character used for values formatted in scientific notation.</summary>
  ''' <param name="grid">The grid to operate on.</param>
  ''' <param name="maxNonZeroDig">The maximum permitted nonzero digits.</param>
  ''' <param name="sciNotSpec">The scientific notation separator.  Must be either 'e' or 'E'.</param>
  ''' <returns>An instance of GridSmartNumberFormatter.  Calling Detach stops it from performing its functions.</returns>
  ''' <remarks></remarks>
  Public Function RegisterGridForSmartFormatting(grid As C1FlexGrid, Optional maxNonZeroDig As Integer = 3,
                                            Optional sciNotSpec As Char = "e"c) As GridSmartNumberFormatter
    Return New GridSmartNumberFormatter(grid, maxNonZeroDig, sciNotSpec)
  End Function


  ''' <summary> This method creates a new instance of GridSmartNumberFormatter for the
  ''' given columns of grid with the maximum permitted non-zero digits and the
  ''' character used for values formatted in scientific notation.</summary>
  ''' <param name="grid">The grid to operate on.</param>
  ''' <param name="cols">The columns to apply the additional formatting to.</param>
  ''' <param name="maxNonZeroDig">The maximum permitted nonzero digits.</param>
  ''' <param name="sciNotSpec">The scientific notation separator.  Must be either 'e' or 'E'.</param>
  ''' <returns>An instance of GridSmartNumberFormatter.
  ''' Calling Detach stops it from performing its functions.</returns>
  ''' <remarks></remarks>
  Public Function RegisterGridForSmartFormatting(grid As C1FlexGrid, cols As HashSet(Of String),
                                            Optional maxNonZeroDig As Integer = 3,
                                            Optional sciNotSpec As Char = "e"c) As GridSmartNumberFormatter
    Return New GridSmartNumberFormatter(grid, cols, maxNonZeroDig, sciNotSpec)
  End Function

  ''' <summary> This method creates a new instance of GridSmartNumberFormatter for the
  ''' given columns of grid, a maximum permitted non-zero digits of 3, and e as the
  ''' character used for values formatted in scientific notation.</summary>
  ''' <param name="grid">The grid to operate on.</param>
  ''' <param name="colsToFormat">The columns to apply the additional formatting to.</param>
  ''' <returns>An instance of GridSmartNumberFormatter.
  ''' Calling Detach stops it from performing its functions.</returns>
  ''' <remarks>An empty list of columns applies the formatting to all Double columns.</remarks>
  Public Function RegisterGridForSmartFormatting(grid As C1FlexGrid,
                                                        ParamArray colsToFormat() As String) _
                                                                   As GridSmartNumberFormatter
    Return New GridSmartNumberFormatter(grid, colsToFormat)
  End Function

  ''' <summary> This method creates a new instance of GridSmartNumberFormatter for the
  ''' given columns of grid with the maximum permitted non-zero digits and the
  ''' character used for values formatted in scientific notation.</summary>
  ''' <param name="grid">The grid to operate on.</param>
  ''' <param name="colsToFormat">The columns to apply the additional formatting to.</param>
  ''' <param name="maxNonZeroDig">The maximum permitted nonzero digits.</param>
  ''' <param name="sciNotSpec">The scientific notation separator.  Must be either 'e' or 'E'.</param>
  ''' <returns>An instance of GridSmartNumberFormatter.
  ''' Calling Detach stops it from performing its functions.</returns>
  ''' <remarks>An empty list of columns applies the formatting to all Double columns.</remarks>
  Public Function RegisterGridForSmartFormatting(grid As C1FlexGrid,
                                                        maxNonZeroDig As Integer,
                                                        sciNotSpec As Char,
                                                        ParamArray colsToFormat() As String) _
                                                                   As GridSmartNumberFormatter
    Return New GridSmartNumberFormatter(grid, maxNonZeroDig, sciNotSpec, colsToFormat)
  End Function

  ''' <summary>
  ''' Keeps the Format of Double columns in step with their data. Each column gets fixed or exponent
  ''' notation with enough places to show up to MaxNonZeroDigits significant digits of its values.
  ''' The instance follows the grid's events until Detach.
  ''' </summary>
  Public Class GridSmartNumberFormatter
#Region "Fields"
    Private WithEvents myGrid As C1FlexGrid
    ''' <summary>Contains the set of columns for which the grid's "smart" number formatting mechanism is to be used.</summary>
    Private ReadOnly _colsToFormat As HashSet(Of String)
    Private _sciFS As Char
    Private _maxNZD As Integer
    'True between StartEdit and AfterEdit.
    Private _editing As Boolean = False
    'True while a control-v key press is in progress.
    Private _pasting As Boolean = False
#End Region
#Region "Properties"
    Public ReadOnly Property Grid() As C1FlexGrid
      Get
        Return myGrid
      End Get
    End Property

    ''' <summary>Get the names of columns that are currently flagged for smart formatting.</summary>
    Public ReadOnly Property FormattedColumnNames() As IReadOnlyCollection(Of String)
      Get
        Return _colsToFormat
      End Get
    End Property

#End Region
#Region "Methods"
    Public Sub FormatAllColumns()
      'If colsToFormat has members, then we iterate those, otherwise we iterate on
      ' the Double columns.
      If _colsToFormat.Count > 0 Then
        ' Named columns are formatted even if they hold non-Double data, but DetermineFormat
        ' leaves such a column's Format as it is. Each name passes VerifyColumn because it is in
        ' the set.
        For Each formatMe In _colsToFormat
          FormatColumn(formatMe)
        Next
      Else
        ' With no names registered, only columns whose DataType is exactly Double are touched.
        ' Single or Decimal columns are skipped.
        For Each col As Column In myGrid.Cols
          If col.DataType Is GetType(Double) Then
            FormatColumn(col)
          End If
        Next
      End If
    End Sub
    ''' <summary>Formats the given column of the registered grid.</summary>
    ''' <param name="name">The column name as a String.</param>
    ''' <returns>The format String as a value of .Format for the column.</returns>
    ''' <remarks></remarks>
    Public Function FormatColumn(name As String) As String
      ' A name outside a non-empty registered set throws ApplicationError before the grid is
      ' touched.
      VerifyColumn(name)
      Return FormatColumn(myGrid.Cols.Item(name))
    End Function

    ''' <summary>Formats the given column of the registered grid.</summary>
    ''' <param name="index">integer index of the column.</param>
    ''' <returns>The format String as a value of .Format for the column.</returns>
    ''' <remarks></remarks>
    Public Function FormatColumn(index As Integer) As String
      ' The index is range-checked first, then its column name is checked against the set.
      VerifyColumn(index)
      Return FormatColumn(myGrid.Cols.Item(index))
    End Function
    ''' <summary>Gets or sets the maximum number of nonzero digits; setting a new value reformats the columns.</summary>
    Public Property MaxNonZeroDigits() As Integer
      Get
        Return _maxNZD
      End Get
      Set(value As Integer)
        ' Reformatting runs only on an actual change, because every reformat rescans all rows of
        ' every column in scope.
        If _maxNZD <> value Then
          _maxNZD = value
          FormatAllColumns()
        End If
      End Set
    End Property
    ''' <summary>Sets ScientificNotationSpecifier to value with a check for being either 'e' or 'E'.</summary>
    Public Property ScientificNotationSpecifier() As Char
      Get
        Return _sciFS
      End Get
      Set(value As Char)
        ' Only "e" and "E" are accepted because the value becomes the first character of a .NET
        ' Format string, where both mean exponent notation.
        If value <> "e" AndAlso value <> "E" Then
          Throw New ArgumentException("The scientific notation specifier can only be e or E.")
        End If
        If value <> _sciFS Then
          _sciFS = value
          FormatAllColumns()
        End If
      End Set
    End Property
    ''' <summary>Adds a column name to the set of columns subject to smart formatting.</summary>
    ''' <param name="colName">The name of the column to include.</param>
    ''' <returns>The value set within the Format property of the column in the FlexGrid.</returns>
    ''' <remarks></remarks>
    Public Function AddColumn(colName As String) As String
      ' Adding the first name turns the empty "all Double columns" set into an explicit one, so
      ' from then on only listed columns are formatted. The name goes in before FormatColumn so
      ' that VerifyColumn accepts it.
      _colsToFormat.Add(colName)
      Return FormatColumn(colName)
    End Function

    ''' <summary>Removes a column name from the set of columns subject to smart formatting.
    ''' </summary>
    ''' <param name="colName">The name of the column to remove.</param>
    ''' <returns>True if the column was in the set of columns subject to smart formatting.</returns>
    ''' <remarks></remarks>
    Public Function RemoveColumn(colName As String) As Boolean
      ' The removed column keeps the Format it already has. Removing the last name returns the
      ' object to the all-Double-columns mode.
      Return _colsToFormat.Remove(colName)
    End Function
    ''' <summary>Stop intercepting the grid's events.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Detach()
      ' Assigning Nothing to a WithEvents field removes the Handles-bound handlers from the old
      ' grid, so no further events reach this object. Members that read myGrid, such as
      ' FormatAllColumns or the property setters, must not be used afterwards.
      myGrid = Nothing
    End Sub

    ''' <summary>Scan given col within the registered grid and set the Format to use</summary>
    ''' <param name="col">The column in question.</param>
    ''' <returns>The value of Format set for the column.</returns>
    ''' <remarks></remarks>
    Private Function FormatColumn(col As Column) As String
      'Sets the .Format of the column to the best fixed or scientific format
      ' for the numbers therein.
      Dim result As String = DetermineFormat(col)
      col.Format = result
      Return result
    End Function

    ''' <summary>Determines the Format value needed for the given column.</summary>
    ''' <param name="forCol">The column in question.</param>
    ''' <returns>The Format value.</returns>
    Private Function DetermineFormat(forCol As Column) As String
      ' Only Double columns are scanned. Any other column keeps its current Format, which
      ' FormatColumn then writes back unchanged.
      If forCol.DataType IsNot GetType(Double) Then Return forCol.Format
      ' With no data rows the loop does not run and the result is "f0".
      Dim maxDec As Integer = 0
      Dim fmtChar As Char = "f"c 'First assume "Fixed"
      For rowIdx = myGrid.Rows.Fixed To myGrid.Rows.Count - 1
        ' Every data row is read, from the first non-fixed row to the last, so each reformat costs
        ' a full pass over the column. CDbl turns an empty (Nothing) cell into 0, which adds no
        ' places.
        Dim newFmtInfo As Pair(Of Char, Integer) = DetermineBestFormat(CDbl(myGrid.Item(rowIdx, forCol.Index)))
        'Once scientific notation has been chosen, it dominates,
        'so don't let a switch BACK to "f" occur.
        If fmtChar <> _sciFS OrElse (Not newFmtInfo.First = "f"c) Then
          ' The first exponent-form value resets maxDec instead of taking the maximum, because
          ' places counted for fixed notation say nothing about the mantissa. Example: 0.125 gives
          ' ("f", 3), then 1e-20 gives ("e", 0) and maxDec drops to 0. A later 2.5 ("f", 1) is
          ' ignored by the test above, so the column ends as "e0".
          If fmtChar <> _sciFS AndAlso newFmtInfo.First = _sciFS Then
            ' if we are switching to scientific notation, then reset maxDec
            fmtChar = _sciFS
            maxDec = newFmtInfo.Second
          Else
            ' The value has the same notation as the column so far, so the largest place count
            ' seen is kept.
            maxDec = Math.Max(maxDec, newFmtInfo.Second)
          End If
        End If
      Next

      ' The Format is the notation character followed by the place count, e.g. "f3" or "E2".
      Dim result As String = fmtChar & maxDec.ToString()
      Return result
    End Function

    ''' <summary>Determines a smart format for the given value.</summary>
    ''' <param name="forVal">The value to whose string representation to determine a smart format for.</param>
    ''' <returns>Pair(of Char, Integer),containing the format character and the digits after 
    ''' the decimal point for a smart format to apply to forVal.</returns>
    ''' <remarks>.ToString("g15") is used to acquire the string which represents the 
    ''' value to be formatted.  The "g" (generic) format chooses the most compact
    ''' of fixed and scientific notation, so the scientific notation specified by "e"
    ''' or "E" is used where ToString("g15") chooses it.</remarks>
    Private Function DetermineBestFormat(forVal As Double) As Pair(Of Char, Integer)
      ' "g15" prints up to 15 significant digits and picks exponent form by itself. Because the
      ' specifier is lowercase, the exponent marker is always a lowercase "e", so the tests below
      ' look for "e" even when _sciFS is "E". Example with _maxNZD = 3: 0.0012345 prints as
      ' "0.0012345" and yields ("f", 5), so "f5" shows 0.00123.
      Dim cellVal = forVal.ToString("g15")
      Dim formatChar As Char = "f"c
      ' Decide if ToString chose fixed or scientific notation.
      If cellVal.IndexOf("e"c) <> -1 Then
        ' The chosen character is _sciFS rather than a literal "e", so the Format string built in
        ' DetermineFormat has the case the caller asked for.
        formatChar = _sciFS
      End If
      ' Count the digits after the decimal point (of the mantissa in scientific
      ' notation) up to the point where the maximum number of nonzero digits,
      ' counted from the first nonzero digit, is reached.
      Dim dpIdx = cellVal.IndexOf("."c)
      ' Whole numbers such as 42 print without a point, and so do exponent forms like "1e-20".
      ' Both get zero places.
      If dpIdx = -1 Then Return Common.Util.UtilFuncs.MakePair(formatChar, 0)

      Dim numDigits As Integer = 0
      Dim actualDigits As Integer = 0
      Dim enoughDigits As Boolean = False
      For idx = dpIdx + 1 To cellVal.Length - 1
        'When "e" is hit, stop because we hit the start of the exponent
        If cellVal(idx) = "e"c Then Exit For

        ' actualDigits counts every place after the point, leading zeros included, because the
        ' format needs enough places to reach the nonzero digits. In "0.00045" the three zeros
        ' still take places, giving 5.
        actualDigits += 1
        ' Leading zeros after the point do not count toward the limit. Once the first nonzero
        ' digit is seen, every later digit counts, zero or not. With a limit of 3, "0.1020" stops
        ' after "102".
        If enoughDigits OrElse cellVal(idx) <> "0"c Then
          enoughDigits = True
          numDigits += 1
          ' Reaching the limit ends the count, so digits beyond the first _maxNZD significant ones
          ' get no places. A _maxNZD of 0 or less still keeps the first nonzero digit, because the
          ' >= test is met at once.
          If numDigits >= _maxNZD Then Exit For
        End If
      Next
      ' When the limit is never reached, all printed decimals are used. For example, "0.5" with a
      ' limit of 3 gives ("f", 1).
      Return Common.Util.UtilFuncs.MakePair(formatChar, actualDigits)

    End Function

    ''' <summary>Throws an ApplicationError exception if the index does not represent a valid column index in the registered grid or is not a colName of a column flagged for smart formatting, if applicable.</summary>
    ''' <param name="index">The numeric column index to check.</param>
    ''' <remarks></remarks>
    Private Sub VerifyColumn(index As Integer)
      If index < 0 OrElse index >= myGrid.Cols.Count Then _
        Throw New ApplicationError("An attempt was made to perform smart formatting for column #" & index & " of grid " & myGrid.Name &
                                   " which is not a valid column index")
      ' After the range check, the same registration rule as for names applies.
      VerifyColumn(myGrid.Cols(index).Name)
    End Sub
    ''' <summary>Throws an ApplicationError exception if name is not the name of a column flagged for smart formatting, if applicable.</summary>
    ''' <param name="name">The column name to check.</param>
    ''' <remarks></remarks>
    Private Sub VerifyColumn(name As String)
      'With no columns registered, all columns are accepted.
      If _colsToFormat.Count <> 0 AndAlso Not _colsToFormat.Contains(name) Then _
        Throw New ApplicationError("An attempt was made to perform smart formatting for column named """ & name & """ of grid " & myGrid.Name &
                                   " which is not one that is registered for smart formatting with this object.")
    End Sub

#Region "Events"
    ''' <summary>Catch the control-v coming in and set _pasting accordingly.</summary>
    Private Sub grid_KeyDown(sender As Object, e As KeyEventArgs) Handles myGrid.KeyDown
      ' Only the flag is set here. The key is not marked handled, so the paste itself goes ahead.
      If e.Control AndAlso e.KeyCode = Keys.V Then
        _pasting = True
      End If
    End Sub
    Private Sub myGrid_StartEdit(sender As Object, e As RowColEventArgs) Handles myGrid.StartEdit
      ' Stays True until AfterEdit, so column-less CellChanged events raised during the edit do
      ' not reformat everything.
      _editing = True
    End Sub
    Private Sub gridComps_CellChanged(sender As Object, e As RowColEventArgs) Handles myGrid.CellChanged
      'A change not tied to a column, while neither editing nor pasting, reformats everything.
      If e.Col = -1 AndAlso Not _editing AndAlso Not _pasting Then
        ' Events without a column that arrive while an edit or paste is in progress are dropped
        ' here, not turned into a full reformat.
        FormatAllColumns()
      ElseIf e.Col <> -1 AndAlso myGrid.Cols.Item(e.Col).DataType Is GetType(Double) Then
        'This is a single cell change; only Double columns are formatted.
        If _colsToFormat.Count > 0 Then
          ' With an explicit column set, a changed Double column outside it is left alone. With an
          ' empty set, every Double column qualifies.
          Dim colName As String = myGrid.Cols.Item(e.Col).Name
          If Not _colsToFormat.Contains(colName) Then Return
        End If

        ' The whole column is rescanned, not only the changed cell, because one new value can
        ' widen the places or switch the column to exponent form.
        FormatColumn(myGrid.Cols.Item(e.Col))
      End If
    End Sub
    Private Sub myGrid_AfterEdit(sender As Object, e As RowColEventArgs) Handles myGrid.AfterEdit
      _editing = False
    End Sub

    ''' <summary>Ends the pasting state started by control-v.</summary>
    Private Sub grid_KeyUp(sender As Object, e As KeyEventArgs) Handles myGrid.KeyUp
      ' Releasing any key ends the paste window, not only V.
      _pasting = False
    End Sub
    ''' <summary>Handles added/removed rows and added columns.</summary>
    Private Sub myGrid_GridChanged(sender As Object, e As GridChangedEventArgs) Handles myGrid.GridChanged
      ' The first two codes reformat every column in scope.
      If e.GridChangedType = GridChangedTypeEnum.RowAdded OrElse e.GridChangedType = GridChangedTypeEnum.RowRemoved Then
        FormatAllColumns()
      ElseIf e.GridChangedType = GridChangedTypeEnum.ColAdded AndAlso _colsToFormat.Count <= 0 AndAlso e.c1 >= 0 Then
        ' This branch runs only when no explicit column set is registered and e.c1 is a real
        ' column index. Only that one column is formatted, and only if it holds Doubles.
        Dim col As Column = myGrid.Cols.Item(e.c1)
        If col.DataType Is GetType(Double) Then
          FormatColumn(col)
        End If
      End If
    End Sub

#End Region

#Region "Constructor(s)"
    ''' <summary> Constructor; given the set of columns, the maximum non-zero digits and
    ''' the character for scientific notation, formats the given columns and keeps them
    ''' formatted.</summary>
    ''' <param name="grid">The grid to operate on.</param>
    ''' <param name="colsToFormat">The columns to apply the additional formatting to.</param>
    ''' <param name="maxNonZeroDig">The maximum permitted nonzero digits.</param>
    ''' <param name="sciNotSpec">The scientific notation separator.  Must be either 'e' or 'E'.</param>
    ''' <remarks>An empty set of columns applies the formatting to all Double columns.</remarks>
    Public Sub New(grid As C1FlexGrid, colsToFormat As IReadOnlyCollection(Of String),
                   Optional maxNonZeroDig As Integer = 3, Optional sciNotSpec As Char = "e"c)
      myGrid = grid
      ' The collection is copied, so later changes to the caller's collection have no effect;
      ' AddColumn and RemoveColumn change the set instead. Formatting runs at once against the
      ' current rows, and later changes arrive through the grid events.
      _colsToFormat = New HashSet(Of String)(colsToFormat)
      _maxNZD = maxNonZeroDig
      _sciFS = sciNotSpec
      FormatAllColumns()
    End Sub

    ''' <summary> Constructor; given the maximum non-zero digits and the character for
    ''' scientific notation, formats all Double columns of grid and keeps them formatted.</summary>
    ''' <param name="grid">The grid to operate on.</param>
    ''' <param name="maxNonZeroDig">The maximum permitted nonzero digits.</param>
    ''' <param name="sciNotSpec">The scientific notation separator.  Must be either 'e' or 'E'.</param>
    ''' <remarks></remarks>
    Public Sub New(grid As C1FlexGrid, Optional maxNonZeroDig As Integer = 3,
                   Optional sciNotSpec As Char = "e"c)
      myGrid = grid
      ' An empty set puts every Double column in scope.
      _colsToFormat = New HashSet(Of String)()
      _maxNZD = maxNonZeroDig
      _sciFS = sciNotSpec
      FormatAllColumns()
    End Sub


    ''' <summary> Constructor; formats the given columns with a maximum of 3 non-zero
    ''' digits and e for scientific notation, and keeps them formatted.</summary>
    ''' <param name="grid">The grid to operate on.</param>
    ''' <param name="colsToFormat">The columns to apply the additional formatting to.</param>
    ''' <remarks>An empty list of columns applies the formatting to all Double columns.</remarks>
    Public Sub New(grid As C1FlexGrid, ParamArray colsToFormat() As String)
      ' Uses 3 digits and "e". The array is copied into a new set by the overload called.
      Me.New(grid, 3, "e"c, colsToFormat)
    End Sub

    ''' <summary> Constructor; given the maximum non-zero digits, the character for
    ''' scientific notation and the columns, formats the given columns and keeps them
    ''' formatted.</summary>
    ''' <param name="grid">The grid to operate on.</param>
    ''' <param name="maxNonZeroDig">The maximum permitted nonzero digits.</param>
    ''' <param name="sciNotSpec">The scientific notation separator.  Must be either 'e' or 'E'.</param>
    ''' <param name="colsToFormat">The columns to apply the additional formatting to.</param>
    ''' <remarks>An empty list of columns applies the formatting to all Double columns.</remarks>
    Public Sub New(grid As C1FlexGrid, maxNonZeroDig As Integer, sciNotSpec As Char, ByVal ParamArray colsToFormat() As String)
      myGrid = grid
      ' An empty ParamArray gives an empty set, meaning all Double columns. Passing Nothing
      ' explicitly makes the HashSet constructor throw.
      _colsToFormat = New HashSet(Of String)(colsToFormat)
      _maxNZD = maxNonZeroDig
      _sciFS = sciNotSpec
      FormatAllColumns()
    End Sub
#End Region
#End Region

  End Class
#End Region

#Region "Constructor - Deny Call"
  ''' <summary>
  ''' A module is never instantiated; this empty Sub New is its shared constructor.
  ''' </summary>
  Sub New()
  End Sub
#End Region
#Region "Collapsible Tree Lib"
  ''' <summary>Expands all nodes in the grid.</summary>
  ''' <param name="inGrid">The grid to operate on.</param>
  ''' <remarks></remarks>
  <Extension()> Public Sub ExpandAllTreeNodes(inGrid As C1FlexGrid, Optional suspendUpdating As Boolean = True)
    SetAllTreeNodesExpanded(inGrid, True, suspendUpdating)
  End Sub
  ''' <summary>Collapses all nodes in the grid.</summary>
  ''' <param name="inGrid">The grid to operate on.</param>
  ''' <remarks></remarks>
  <Extension()> Public Sub CollapseAllTreeNodes(inGrid As C1FlexGrid, Optional suspendUpdating As Boolean = True)
    SetAllTreeNodesExpanded(inGrid, False, suspendUpdating)
  End Sub
  ''' <summary>Expands or collapse all nodes in the grid.</summary>
  ''' <param name="inGrid">The grid to operate on.</param>
  ''' <param name="expanded">True to expand, False to collapse.</param>
  ''' <remarks></remarks>
  Public Sub SetAllTreeNodesExpanded(inGrid As C1FlexGrid, expanded As Boolean, Optional suspendUpdating As Boolean = True)
    If suspendUpdating Then inGrid.BeginUpdate()
    Try
      For Each r As Row In inGrid.Rows
        ' Rows that are not tree nodes are skipped, since only nodes have an Expanded state.
        If r.IsNode Then
          r.Node.Expanded = expanded
        End If
      Next
    Finally
      If suspendUpdating Then inGrid.EndUpdate()
    End Try
  End Sub

  ''' <summary>Expands or collapse all children nodes of a given node.</summary>
  ''' <param name="inGrid">The grid to operate on.</param>
  ''' <param name="expanded">True to expand, False to collapse.</param>
  ''' <param name="under">The parent node.</param>
  ''' <remarks></remarks>
  Public Sub SetAllTreeNodesExpanded(inGrid As C1FlexGrid, expanded As Boolean, under As C1.Win.C1FlexGrid.Node, Optional suspendUpdating As Boolean = True)
    ' The lambda ignores the row and gives the same answer for every descendant.
    SetAllTreeNodesExpanded(inGrid, Function(r) expanded, under, suspendUpdating)
  End Sub

  ''' <summary>Expands or collapse all nodes in the grid, given a predicate on the row which
  ''' indicates whether to expand or collapse.</summary>
  ''' <param name="inGrid">The grid to operate on.</param>
  ''' <param name="pred">True to expand, False to collapse.</param>
  ''' <remarks></remarks>
  Public Sub SetAllTreeNodesExpanded(inGrid As C1FlexGrid, pred As Func(Of Row, Boolean), Optional suspendUpdating As Boolean = True)
    If suspendUpdating Then inGrid.BeginUpdate()
    Try
      For Each r As Row In inGrid.Rows
        If r.IsNode Then
          r.Node.Expanded = pred(r)
        End If
      Next
    Finally
      If suspendUpdating Then inGrid.EndUpdate()
    End Try
  End Sub

  ''' <summary>Expands or collapse all children nodes of a given node, given a predicate on the row which
  ''' indicates whether to expand or collapse.</summary>
  ''' <param name="inGrid">The grid to operate on.</param>
  ''' <param name="pred">True to expand, False to collapse.</param>
  ''' <param name="under">The parent node.</param>
  ''' <remarks></remarks>
  Public Sub SetAllTreeNodesExpanded(inGrid As C1FlexGrid, pred As Func(Of Row, Boolean), under As C1.Win.C1FlexGrid.Node, Optional suspendUpdating As Boolean = True)
    ' The scan starts below the parent and stops at the first node at or above the parent's level,
    ' which is where its subtree ends. Every descendant node is set, not only direct children, and
    ' the parent itself is left as it is.
    Dim ri = under.Row.Index, lvl = under.Level
    If suspendUpdating Then inGrid.BeginUpdate()
    Try
      With inGrid.Rows
        For i = ri + 1 To .Count - 1
          Dim r = .Item(i)
          If r.IsNode Then
            ' A Return inside Try still runs Finally, so EndUpdate always follows BeginUpdate.
            If r.Node.Level <= lvl Then Return
            r.Node.Expanded = pred(r)
          End If
        Next
      End With

    Finally
      If suspendUpdating Then inGrid.EndUpdate()
    End Try
  End Sub

  ''' <summary>
  ''' Expands all nodes at levels less than toLevel and collapses all others.
  ''' </summary>
  ''' <param name="inGrid">The grid to operate on.</param>
  ''' <param name="toLevel">The level below which all nodes in the hierarchy should be expanded.</param>
  ''' <remarks></remarks>
  <Extension()> Public Sub ExpandTreeToLevel(inGrid As C1FlexGrid, toLevel As Integer, Optional suspendUpdating As Boolean = True)
    If suspendUpdating Then inGrid.BeginUpdate()
    Try
      For Each r As Row In inGrid.Rows
        If r.IsNode Then
          ' Levels below toLevel are expanded. Example: toLevel = 2 expands levels 0 and 1 and
          ' collapses level 2 and deeper; 0 or less collapses every node.
          r.Node.Expanded = (r.Node.Level < toLevel)
        End If
      Next
    Finally
      If suspendUpdating Then inGrid.EndUpdate()
    End Try
  End Sub
  ''' <summary>Expands nodes at levels less than toLevel and collapses the others,
  ''' starting from a given node.</summary>
  ''' <param name="inGrid">The grid to operate on.</param>
  ''' <param name="under">The parent node.</param>
  ''' <param name="toLevel">The level below which nodes in the hierarchy should be expanded.</param>
  ''' <remarks></remarks>
  <Extension()> Public Sub ExpandTreeToLevel(inGrid As C1FlexGrid, under As C1.Win.C1FlexGrid.Node, toLevel As Integer, Optional suspendUpdating As Boolean = True)
    Dim ri = under.Row.Index, lvl = under.Level
    If suspendUpdating Then inGrid.BeginUpdate()
    Try
      With inGrid.Rows
        For i = ri + 1 To .Count - 1
          Dim r = .Item(i)
          If r.IsNode Then
            If r.Node.Level <= lvl Then
              Return
            ElseIf r.Node.Level <= toLevel Then
              r.Node.Expanded = False
            End If
          End If
        Next
      End With
      For Each r As Row In inGrid.Rows
        If r.IsNode Then
          r.Node.Expanded = (r.Node.Level < toLevel)
        End If
      Next
    Finally
      If suspendUpdating Then inGrid.EndUpdate()
    End Try
  End Sub

#End Region

#Region "Binding Management"
  ''' <summary>Rebinds the data in grid according to toSource, potentially emptySource, and stopping any sort binding on grid and then resuming it.</summary>
  ''' <typeparam name="T">The type of objects contained in the rowsource</typeparam>
  ''' <param name="grid">The grid to reset the rowsource of.</param>
  ''' <param name="toSource">The collection that is to become the new rowsource of grid.</param>
  ''' <param name="emptySource">An optional collection to bind to grid before binding it to toSource.</param>
  ''' <param name="sortBindListener">An optional handler to bind to support stopping and resuming sort bindings.  If emptySource and toSource are the same object, sort binding is not attempted.</param>
  ''' <remarks>Only C1.Win.C1FlexGrid instances can be used for grid.</remarks>
  <Extension()> Public Sub RebindGrid(Of T)(grid As C1FlexGrid, toSource As IEnumerable(Of T), Optional emptySource As IEnumerable(Of T) = Nothing, Optional sortBindListener As ISortable(Of T).EventHandler(Of ISortable(Of T), EventArgs) = Nothing)
    RebindGrid(Of T, T)(grid, toSource, emptySource, sortBindListener)
  End Sub

  ''' <summary>Rebinds the data in grid according to toSource, potentially emptySource, a sort binding by type SortT on grid and then resuming it.</summary>
  ''' <typeparam name="ListT">The type of objects contained in the rowsource</typeparam>
  ''' <typeparam name="SortT">The type of ISortable bound to grid to listen on for sort bindings using sortBindListener.</typeparam>
  ''' <param name="grid">The grid to reset the rowsource of.</param>
  ''' <param name="toSource">The collection that is to become the new rowsource of grid.</param>
  ''' <param name="emptySource">An optional collection to bind to grid before binding it to toSource.</param>
  ''' <param name="sortBindListener">An optional handler to bind to support stopping and resuming sort bindings.  If emptySource and toSource are the same object, sort binding is not attempted.</param>
  ''' <remarks>Only C1.Win.C1FlexGrid instances can be used for grid.</remarks>
  <Extension()> Public Sub RebindGrid(Of ListT, SortT)(grid As C1FlexGrid, toSource As IEnumerable(Of ListT), Optional emptySource As IEnumerable(Of ListT) = Nothing, Optional sortBindListener As ISortable(Of SortT).EventHandler(Of ISortable(Of SortT), EventArgs) = Nothing)
    RebindGrid(Of ListT, ListT, SortT)(grid, toSource, emptySource, sortBindListener)
  End Sub

  ''' <summary>Rebinds the data in grid according to toSource, potentially emptySource, and stopping any sort binding on grid and then resuming it.</summary>
  ''' <typeparam name="SListT">The type of objects contained in the rowsource</typeparam>
  ''' <typeparam name="EListT">The type of objects in and acceptable for the emptySource.</typeparam>
  ''' <typeparam name="SortT">The type of ISortable bound to grid to listen on for sort bindings using sortBindListener.</typeparam>
  ''' <param name="grid">The grid to reset the rowsource of.</param>
  ''' <param name="toSource">The collection that is to become the new rowsource of grid.</param>
  ''' <param name="emptySource">An optional collection to bind to grid before binding it to toSource.</param>
  ''' <param name="sortBindListener">An optional handler to bind to support stopping and resuming sort bindings.  If emptySource and toSource are the same object, sort binding is not attempted.</param>
  ''' <remarks>Only C1.Win.C1FlexGrid instances can be used for grid.</remarks>
  <Extension()> Public Sub RebindGrid(Of SListT, EListT, SortT)(grid As C1FlexGrid, toSource As IEnumerable(Of SListT), Optional emptySource As IEnumerable(Of EListT) = Nothing, Optional sortBindListener As ISortable(Of SortT).EventHandler(Of ISortable(Of SortT), EventArgs) = Nothing)
    ' The listener is unbound before DataSource changes, because SortUnbindGrid finds the source
    ' through the grid's current DataSource. After rebinding, the old source can no longer be
    ' reached this way.
    If sortBindListener IsNot Nothing Then SortUnbindGrid(Of SortT)(grid, sortBindListener)

    ' With emptySource assigned in between, toSource is set against a different current source,
    ' even when it is the grid's present DataSource.
    If emptySource IsNot Nothing Then grid.DataSource = emptySource
    grid.DataSource = toSource

    ' The listener is bound only after the new DataSource is in place, because SortBindGrid reads
    ' it from the grid. When toSource is emptySource, including both being Nothing, no binding is
    ' made.
    If sortBindListener IsNot Nothing AndAlso toSource IsNot emptySource Then SortBindGrid(Of SortT)(grid, sortBindListener)
  End Sub

  ''' <summary>Binds to the grid's sort events using the listener and grid's current DataSource and if it is a compatible sortable data structure.</summary>
  ''' <typeparam name="T">The type of object contained in the SortApplied events to handle.</typeparam>
  ''' <param name="grid">The grid to resume sort binding on.</param>
  ''' <param name="lstner">An ISortable(Of T)'s SortApplied event handler to begin scrutinizing for a sort application event.</param>
  ''' <remarks>Only C1.Win.C1FlexGrid instances can be used for grid.</remarks>
  Public Sub SortBindGrid(Of T)(grid As C1FlexGrid, lstner As ISortable(Of T).EventHandler(Of ISortable(Of T), EventArgs))
    Dim bindToMe = TryCast(grid.DataSource, ISortable(Of T))
    ' A DataSource that is not an ISortable(Of T) is skipped without error. Adding the same
    ' listener twice makes it run twice, so every bind needs a matching unbind.
    If bindToMe IsNot Nothing Then AddHandler bindToMe.SortApplied, lstner
  End Sub

  ''' <summary>Unbinds from the grid's sort events using the listener and grid's current DataSource and if it is a compatible sortable data structure.</summary>
  ''' <typeparam name="T">The type of object contained in the SortApplied events to handle.</typeparam>
  ''' <param name="grid">The grid to stop sort binding on.</param>
  ''' <param name="lstner">An ISortable(Of T)'s SortApplied event handler to stop scrutinizing for a sort application event.</param>
  ''' <remarks>Only C1.Win.C1FlexGrid instances can be used for grid.</remarks>
  Public Sub SortUnbindGrid(Of T)(grid As C1FlexGrid, lstner As ISortable(Of T).EventHandler(Of ISortable(Of T), EventArgs))
    Dim bindToMe = TryCast(grid.DataSource, ISortable(Of T))
    ' Removing a listener that is not attached has no effect.
    If bindToMe IsNot Nothing Then RemoveHandler bindToMe.SortApplied, lstner
  End Sub

#End Region

#Region "Nodes"
  ''' <summary>Adds a new row to the end of a tree grid and return it.</summary>
  ''' <param name="grid">The grid to add a row to.</param>
  ''' <param name="level">The level of the node to add.</param>
  ''' <returns>The new row created and added (already bound to the grid).</returns>
  ''' <remarks></remarks>
  <Extension()> Public Function AddNodeRow(grid As C1FlexGrid, level As Integer) As Row
    Return InsertNodeRow(grid, grid.Rows.Count, level)
  End Function

  ''' <summary>Adds a contiguous range of new rows to the end of a tree grid.</summary>
  ''' <param name="grid">The grid to add the rows to.</param>
  ''' <param name="count">The number of rows to add (should be at least one).</param>
  ''' <param name="level">The level of each node to add.</param>
  ''' <remarks></remarks>
  Public Sub AddNodeRowRange(grid As C1FlexGrid, count As Integer, level As Integer)
    InsertNodeRowRange(grid, grid.Rows.Count, count, level)
  End Sub

  ''' <summary>Inserts a row of the given level into a tree grid at the given position and return it.</summary>
  ''' <param name="grid">The grid to add a row to.</param>
  ''' <param name="index">The index to insert before.</param>
  ''' <param name="level">The level of the node to add.</param>
  ''' <param name="suspendUpdating">True to suspend grid updating otherwise False.</param>
  ''' <returns>The new row created and added (already bound to the grid).</returns>
  ''' <remarks></remarks>
  Public Function InsertNodeRow(grid As C1FlexGrid, index As Integer, level As Integer, Optional suspendUpdating As Boolean = True) As Row
    If suspendUpdating Then grid.BeginUpdate()
    Try
      ' InsertNode places the new node before index; an index equal to Rows.Count appends it.
      Dim result = grid.Rows.InsertNode(index, level)
      Dim parent = result.Parent
      ' A collapsed parent is opened and shut again, so its collapsed state is applied once more
      ' with the new child in place.
      If parent IsNot Nothing AndAlso parent.Collapsed Then
        parent.Collapsed = False
        parent.Collapsed = True
      End If
      Return result.Row
    Finally
      If suspendUpdating Then grid.EndUpdate()
    End Try
  End Function

  ''' <summary>Inserts contiguous nodes of the given level into a tree grid at the given position.</summary>
  ''' <param name="grid">The tree grid to add rows to.</param>
  ''' <param name="index">The index to insert before.</param>
  ''' <param name="count">The number of rows to insert.</param>
  ''' <param name="level">The level of each node to add.</param>
  ''' <param name="suspendUpdating">True to suspend grid updating otherwise False.</param>
  ''' <remarks></remarks>
  Public Sub InsertNodeRowRange(grid As C1FlexGrid, index As Integer, count As Integer, level As Integer, Optional suspendUpdating As Boolean = True)
    If suspendUpdating Then grid.BeginUpdate()
    Try
      Dim parent As Node = Nothing
      For i = 1 To count
        ' Every node goes in at the same index, so each new row lands above those inserted before
        ' it. A count of 0 or less inserts nothing and leaves parent Nothing.
        Dim node = grid.Rows.InsertNode(index, level)
        ' The parent is taken from the first inserted node. All the nodes share the same position
        ' and level.
        If parent Is Nothing Then parent = node.Parent
      Next
      ' The collapsed state is re-applied once, after all rows are in.
      If parent IsNot Nothing AndAlso parent.Collapsed Then
        parent.Collapsed = False
        parent.Collapsed = True
      End If
    Finally
      If suspendUpdating Then grid.EndUpdate()
    End Try
  End Sub

  ''' <summary>Gets a list containing the indices of the rows of the ancestors of node from the top level to the start row.</summary>
  ''' <param name="ri">The row index of the node to find the path to the root.</param>
  ''' <param name="inGrid">The grid having the rows of interest.</param>
  ''' <returns>A list containing the indices of the rows of the ancestors of node from the top level to the start row.</returns>
  ''' <remarks></remarks>
  Public Function GetNodeFullPath(ri As Integer, inGrid As C1FlexGrid) As List(Of Integer)
    Dim result As New List(Of Integer)(4)
    With inGrid.Rows
      ' An out-of-range index or a row that is not a node gives an empty list.
      If ri < 0 OrElse ri >= .Count OrElse Not .Item(ri).IsNode Then Return result
      Dim nd = inGrid.Rows(ri).Node
      result.Add(ri)
      Do
        nd = nd.Parent
        If nd Is Nothing Then Return result
        ' Ancestors are inserted at the front, so the list runs from the root down. Example: a
        ' node in row 9 whose parent is row 5 and grandparent row 1 gives [1, 5, 9].
        result.Insert(0, nd.Row.Index)
      Loop
    End With
  End Function
#End Region
#Region "Tester and Error Reporting"
  ''' <summary>Applies the tester function to a row's bound item and sets the error associated with the row to the result.</summary>
  ''' <param name="r">The Row to test.</param>
  ''' <param name="tester">A function that produces a Log from an object of type T.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <returns>The result log or an empty log.</returns>
  ''' <remarks></remarks>
  Public Function UpdateRowError(Of T)(r As Row, tester As Func(Of T, Log), Optional invalidate As Boolean = False) As Log
    ' BoundDataExtractor casts the row's DataSource, so a row bound to another type throws
    ' InvalidCastException.
    Return UpdateRowError(Of T)(r, tester, Function(rw) BoundDataExtractor(Of T)(rw), invalidate)
  End Function
  ''' <summary>Applies the tester function to a row's data and sets the error associated with the row to the result.</summary>
  ''' <param name="r">The Row to test.</param>
  ''' <param name="tester">A function that produces a Log from an object of type T.</param>
  ''' <param name="extractor">A Function that extracts a "T" from row in any way needed.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <returns>The result log or an empty log.</returns>
  Public Function UpdateRowError(Of T)(r As Row, tester As Func(Of T, Log), extractor As Func(Of Row, T), Optional invalidate As Boolean = False) As Log
    Dim result As Log = Nothing
    Dim checkMe = extractor(r)
    ' When nothing can be extracted, UserData keeps what was stored before, so an earlier error
    ' stays on the row until ClearRowError resets it.
    If Not IsNothing(checkMe) Then
      result = tester(checkMe)
      ' The row's UserData holds the Log, and ClearRowError sets it to Nothing, so UserData on
      ' these rows is reserved for this purpose.
      r.UserData = result
      If invalidate Then r.Invalidate()
    End If
    ' Never returns Nothing, so callers can Merge or read the result without a check.
    Return If(result Is Nothing, New Log(), result)
  End Function
  ''' <summary>Clears the error associated with the row.</summary>
  ''' <param name="r">The Row to clear.</param>
  ''' <param name="setIcon">True to nullify the image associated with the row.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <remarks></remarks>
  Public Sub ClearRowError(r As Row, Optional setIcon As Boolean = True, Optional invalidate As Boolean = False)
    r.UserData = Nothing
    ' The icon lives in column 0, the same cell UpdateRowError writes to.
    If setIcon Then r.Grid.SetCellImage(r.Index, 0, Nothing)
    If invalidate Then r.Invalidate()
  End Sub

  ''' <summary>Clears the error associated with the row.</summary>
  ''' <param name="grid">The grid whose row to clear.</param>
  ''' <param name="row">The index of the row to clear.</param>
  ''' <param name="setIcon">True to clear the icon associated with the cells.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <remarks></remarks>
  Public Sub ClearRowError(grid As C1FlexGrid, row As Integer,
                                  Optional setIcon As Boolean = True, Optional invalidate As Boolean = False)
    ClearRowError(grid.Rows(row), setIcon, invalidate)
  End Sub

  ''' <summary>Tests a grid row for an error returns the test result and set the temporary records associated to reflect it.</summary>
  ''' <typeparam name="T">The expected type of the row's bound data item.</typeparam>
  ''' <param name="grid">The grid whose row to test.</param>
  ''' <param name="row">The index of the row to test.</param>
  ''' <param name="tester">A function that produces a Log from an object of type T.</param>
  ''' <param name="setIcon">True to set the icon associated with the cells.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <returns>The Log relating to the test performed.</returns>
  ''' <remarks>If no data can be extracted (the row is has no bound object), then
  ''' the error is not set and an empty log is returned.</remarks>
  <Extension()> Public Function UpdateRowError(Of T)(grid As C1FlexGrid,
      row As Integer, tester As Func(Of T, Log),
      Optional setIcon As Boolean = True, Optional invalidate As Boolean = False) As Log
    Return UpdateRowError(Of T)(grid, row, tester, Function(r) BoundDataExtractor(Of T)(r), setIcon, invalidate, GRID_ERROR_ICON_HEIGHT, GRID_ERROR_ICON_WIDTH)
  End Function

  ''' <summary>Tests all grid rows for an error and returns the test result and sets the temporary records associated to reflect it.</summary>
  ''' <typeparam name="T">The expected type of the row's bound data item.</typeparam>
  ''' <param name="grid">The grid whose row to test.</param>
  ''' <param name="tester">A function that produces a Log from an object of type T.</param>
  ''' <param name="setIcon">True to set the icon associated with the cells.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <returns>The Log relating to the test performed.</returns>
  ''' <remarks>If no data can be extracted (the row is has no bound object), then
  ''' the error is not set for that row.</remarks>
  <Extension()> Public Function UpdateRowErrors(Of T)(grid As C1FlexGrid, tester As Func(Of T, Log),
                                      Optional setIcon As Boolean = True, Optional invalidate As Boolean = False) As Log
    Return UpdateRowErrors(Of T)(grid, tester, Function(r) BoundDataExtractor(Of T)(r), setIcon, invalidate)
  End Function

  ''' <summary>Tests all grid rows for an error and returns the test result and sets the temporary records associated to reflect it.</summary>
  ''' <typeparam name="T">The expected type of the row's bound data item.</typeparam>
  ''' <param name="grid">The grid whose row to test.</param>
  ''' <param name="tester">A function that produces a Log from an object of type T.</param>
  ''' <param name="extractor">A Function that extracts a "T" from row in any way needed.</param>
  ''' <param name="setIcon">True to set the icon associated with the cells.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <returns>The Log relating to the test performed.</returns>
  ''' <remarks>If no data can be extracted (the row is has no bound object), then
  ''' the error is not set for that row.</remarks>
  <Extension()> Public Function UpdateRowErrors(Of T)(grid As C1FlexGrid, tester As Func(Of T, Log), extractor As Func(Of Row, T),
                                        Optional setIcon As Boolean = True, Optional invalidate As Boolean = False) As Log
    Dim result As New Log()
    With grid.Rows
      ' Only data rows are tested, and their Logs are merged into one result.
      For i = .Fixed To .Count - 1
        ' False is passed so rows are not redrawn one by one; a single grid.Invalidate follows
        ' when requested.
        result.Merge(UpdateRowError(Of T)(grid, i, tester, extractor, setIcon, False, GRID_ERROR_ICON_HEIGHT, GRID_ERROR_ICON_WIDTH))
      Next
    End With
    If invalidate Then grid.Invalidate()
    Return result
  End Function

  ''' <summary>Clears all row-specific errors relating to the error report system.</summary>
  ''' <param name="grid">The grid whose row errors to clear.</param>
  ''' <param name="setIcon">True to clear the icon associated with the cells.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <remarks></remarks>
  <Extension()> Public Sub ClearRowErrors(grid As C1FlexGrid, Optional setIcon As Boolean = True, Optional invalidate As Boolean = False)
    With grid.Rows
      For i = .Fixed To .Count - 1
        ' With invalidate set, each row is redrawn separately.
        ClearRowError(grid, i, setIcon, invalidate)
      Next
    End With
  End Sub

  ''' <summary>Tests a grid row for an error returns the test result and set the temporary records associated to reflect it.</summary>
  ''' <typeparam name="T">The expected type of the row's bound data item.</typeparam>
  ''' <param name="grid">The grid whose row to test.</param>
  ''' <param name="row">The index of the row to test.</param>
  ''' <param name="tester">A function that produces a Log from an object of type T.</param>
  ''' <param name="extractor">A Function that extracts a "T" from row in any way needed.</param>
  ''' <param name="setIcon">True to set the icon associated with the cells.</param>
  ''' <param name="invalidate">Indicates if the control should redraw after the update.</param>
  ''' <param name="iconHght">The height in pixels of the icon in the cell.</param>
  ''' <param name="iconWdth">The width in pixels of the icon in the cell.</param>
  ''' <returns>The Log relating to the test performed.</returns>
  ''' <remarks>The icon is placed in the first column of the row.</remarks>
  <Extension()> Public Function UpdateRowError(Of T)(grid As C1FlexGrid, row As Integer, tester As Func(Of T, Log), extractor As Func(Of Row, T), Optional setIcon As Boolean = True, Optional invalidate As Boolean = False, Optional iconHght As Integer = GRID_ERROR_ICON_HEIGHT, Optional iconWdth As Integer = GRID_ERROR_ICON_WIDTH) As Log
    'Set the appropriate error report data for the row to be error with type T
    With grid.Rows
      'Only data rows (after the fixed ones) can carry an error
      If row < .Fixed OrElse row >= .Count Then Return New Log()
      ' Header rows and out-of-range rows were already answered above with an empty Log, leaving
      ' UserData and the icon untouched.
      Dim l = UpdateRowError(Of T)(.Item(row), tester, extractor, invalidate)
      If setIcon Then
        ' This compares by reference against the shared BLANK_ICON. A blank result clears column
        ' 0's image rather than drawing an empty one.
        If l.Icon Is Log.BLANK_ICON Then
          grid.SetCellImage(row, 0, Nothing)
        Else
          grid.SetCellImage(row, 0, l.IconImage(iconHght, iconWdth))
        End If
      End If
      Return l
    End With
  End Function

#End Region
#Region "BoundDataExtractor, Helper Functions"
  ''' <summary>Gets the bound item for the given row.</summary>
  ''' <typeparam name="T">The type of the object bound to the row.</typeparam>
  ''' <param name="r">The row to examine.</param>
  ''' <returns>An object of type T.</returns>
  ''' <remarks>This function returns nothing/null if the data item is null.</remarks>
  Public Function BoundDataExtractor(Of T)(r As Row) As T
    Return DirectCast(r.DataSource, T)
  End Function
#End Region
#Region "Clipboard and Printing"

  ''' <summary>Returns an image of the grid as it is visible.</summary>
  ''' <param name="grid">The grid to render.</param>
  ''' <returns>An Image object.</returns>
  ''' <remarks></remarks>
  Public Function CopyGridToImage(grid As C1FlexGrid) As Image
    Return CopyGridToImage(grid, New Rectangle(0, 0, grid.Width, grid.Height))
  End Function
  ''' <summary>Draws a portion of the grid as an image</summary>
  ''' <param name="grid">The grid to render.</param>
  ''' <param name="area">The area of the grid, relative to its top-left corner. area cannot extend outside the grid's bounds.</param>
  ''' <returns>An Image object.</returns>
  ''' <remarks></remarks>
  Public Function CopyGridToImage(grid As C1FlexGrid, area As Rectangle) As Image
    ' The caller owns the returned Bitmap and should dispose it. area needs a positive width and
    ' height for the Bitmap constructor.
    Dim isl As New Bitmap(area.Width, area.Height)
    grid.DrawToBitmap(isl, area)
    Return isl
  End Function
  ''' <summary>Copies an image of the grid, as created by the grid's CreateImage,
  ''' to the Clipboard as a Bitmap.</summary>
  ''' <param name="grid">The grid to render.</param>
  ''' <remarks></remarks>
  Public Sub CopyGridToClipboard(grid As C1FlexGrid)
    ' Only the grid's image is disposed. The Bitmap stays the clipboard's: Mono keeps it and
    ' renders it only when another program pastes.
    Using img = grid.CreateImage()
      Clipboard.SetImage(New Bitmap(img))
    End Using
  End Sub
  ''' <summary>Draws and copies a portion of the grid as an image to the clipboard.</summary>
  ''' <param name="grid">The grid to render.</param>
  ''' <param name="area">The area of the grid, relative to its top-left corner. area cannot extend outside the grid's bounds.</param>
  ''' <remarks></remarks>
  Public Sub CopyGridToClipboard(grid As C1FlexGrid, area As Rectangle)
    Clipboard.SetImage(CopyGridToImage(grid, area))
  End Sub
  ''' <summary>Performs a simple print operation on the given grid.</summary>
  ''' <param name="grid">The grid to render.</param>
  ''' <param name="flags">The options with which to print the grid.</param>
  ''' <param name="printDocName">The name of the document on the page.</param>
  ''' <param name="header">The header text of the page.</param>
  ''' <param name="footer">The footer text of the page.</param>
  ''' <remarks></remarks>
  Public Sub PrintGrid(grid As C1FlexGrid, Optional flags As PrintGridFlags = PrintGridFlags.FitToPageWidth Or PrintGridFlags.ShowPreviewDialog,
                              Optional printDocName As String = "Grid", Optional header As String = "", Optional footer As String = "")
    grid.PrintGrid(printDocName, flags, header, footer)
  End Sub
#End Region
#Region "Draw and Paint Methods"

  ''' <summary>Draws a gradient from c1 to c2 according to gradMode over the cell, a black border around it, and then the cell's content.</summary>
  ''' <param name="drawArgs">The event args with which to draw.</param>
  ''' <param name="c1">The first color of the gradient.</param>
  ''' <param name="c2">The second color of the gradient.</param>
  ''' <param name="gradMode">The gradient mode (Top-Bottom [Vertical] or Left-Right [Horizontal] etc.).</param>
  ''' <param name="margin">A margin with which to shrink the gradient vertically within the cell.</param>
  ''' <remarks></remarks>
  Public Sub DrawGradientCell(drawArgs As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs, c1 As Color, c2 As Color, Optional gradMode As LinearGradientMode = LinearGradientMode.Vertical, Optional margin As Integer = 0)
    Dim r As Rectangle = drawArgs.Bounds
    ' A margin that leaves no height skips all drawing, the cell content included, because a
    ' zero-height rectangle cannot back a LinearGradientBrush. Example: height 20 with margin 10
    ' draws nothing; margin 3 draws a 14-pixel band starting 3 pixels down.
    If 2 * margin >= r.Height Then Return
    r.Height -= 2 * margin
    r.Y += margin
    Using br As New LinearGradientBrush(r, c1, c2, gradMode)
      drawArgs.Graphics.FillRectangle(br, r)
    End Using
    drawArgs.Graphics.DrawRectangle(Pens.Black, r)
    ' Content is drawn last so it sits above the gradient and border. Only content is drawn; the
    ' grid's own background and border are not.
    drawArgs.DrawCell(DrawCellFlags.Content)
  End Sub
#End Region
#Region "Selection Functions"
  ''' <summary>
  ''' Selects the given row as the grid is configured (only rows; not plus ColumnRange selection too).
  ''' </summary>
  ''' <param name="grid">The grid to perform the selection against.</param>
  ''' <param name="r">The row index to select.</param>
  ''' <remarks></remarks>
  Public Sub SelectRow(grid As C1FlexGrid, r As Integer)
    If grid.SelectionMode = SelectionModeEnum.ListBox Then
      ' In ListBox mode rows already selected stay selected; this only adds row r.
      grid.Rows(r).Selected = True
    Else
      With grid
        ' The new range replaces the selection and spans from the first scrollable column to the
        ' last. That is exactly what IsWholeRowSelected and SelectedRows with wholeRowsOnly accept
        ' as whole rows.
        .Select(.GetCellRange(r, .Cols.Fixed, r, .Cols.Count - 1), False)
      End With
    End If
  End Sub
  ''' <summary>
  ''' Selects the range of rows r1 to r2 as the grid is configured.
  ''' </summary>
  ''' <param name="grid">The grid to perform the selection against.</param>
  ''' <param name="r1">The row index of the first selected row.</param>
  ''' <param name="r2">The row index of the last selected row.</param>
  ''' <remarks></remarks>
  Public Sub SelectRowRange(grid As C1FlexGrid, r1 As Integer, r2 As Integer)
    If grid.SelectionMode = SelectionModeEnum.ListBox Then
      For r = r1 To r2
        grid.Rows(r).Selected = True
      Next
    Else
      With grid
        .Select(.GetCellRange(r1, .Cols.Fixed, r2, .Cols.Count - 1), False)
      End With
    End If
  End Sub
  ''' <summary>
  ''' Selects the column c as the grid is configured (only column; not plus RowRange selection too).
  ''' </summary>
  ''' <param name="grid">The grid to perform the selection against.</param>
  ''' <param name="c">The column index of the column to select.</param>
  ''' <remarks></remarks>
  Public Sub SelectCol(grid As C1FlexGrid, c As Integer)
    With grid
      ' Columns are always selected as a cell range, whatever the SelectionMode. The range spans
      ' the first data row to the last, matching IsWholeColumnSelected.
      .Select(.GetCellRange(.Rows.Fixed, c, .Rows.Count - 1, c), False)
    End With
  End Sub
  ''' <summary>
  ''' Selects a range of column c1 to c2 as the grid is configured (only columns; not plus RowRange selection too).
  ''' </summary>
  ''' <param name="grid">The grid to perform the selection against.</param>
  ''' <param name="c1">The column index of the first column of the range to select.</param>
  ''' <param name="c2">The column index of the last column of the range to select.</param>
  ''' <remarks></remarks>
  Public Sub SelectColRange(grid As C1FlexGrid, c1 As Integer, c2 As Integer)
    With grid
      .Select(.GetCellRange(.Rows.Fixed, c1, .Rows.Count - 1, c2), False)
    End With
  End Sub
#End Region
#Region "Private Methods"
  ''' <summary>Provides the guts of the GetEnumDataMap methods.</summary>
  ''' <typeparam name="T">A hint to the compiler in invocations like Func(Of T, Boolean).</typeparam>
  ''' <param name="enumT">The type used to drive the enumeration loop.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusionFunc">An optional predicate on objects of enumT which indicates if the value should be excluded from the result.  Values for which this returns true are excluded, and vice-versa.  Null results in no exclusions.</param>
  ''' <returns>Dictionary of key-value pairs.</returns>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Private Function GetEnumDataMapImpl(Of T)(enumT As Type, Optional propName As String = "Name", Optional exclusionFunc As Func(Of T, Boolean) = Nothing) As Dictionary(Of T, String)
    ' Checked up front so that a non-enum type fails with ApplicationError rather than with the
    ' ArgumentException from Enum.GetValues.
    If Not enumT.IsEnum Then Throw New ApplicationError("Cannot use GetEnumDataMap on a type that is not an enumeration type.")
    Dim result As New Dictionary(Of T, String)

    For Each f As T In System.Enum.GetValues(enumT)
      If exclusionFunc Is Nothing OrElse Not exclusionFunc(f) Then
        ' An enumeration with two names for one value returns that value twice from GetValues.
        ' This check keeps Dictionary.Add from throwing on the repeat, so the value gets one
        ' entry.
        If Not result.ContainsKey(f) Then
          Dim val = Common.Util.UtilFuncs.GetEnumDisplayValue(enumT, f.ToString(), propName)
          If val Is Nothing Then val = f.ToString()
          result.Add(f, val)
        End If
      End If
    Next

    Return result
  End Function

  ''' <summary>Provides the guts of the GetEnumComboList methods.  It returns a pipe delineated string of the descriptions of the values from the enumeration enumT.</summary>
  ''' <typeparam name="T">A hint to the compiler in invocations like Func(Of T, Boolean).</typeparam>
  ''' <param name="enumT">The type used to drive the enumeration loop.</param>
  ''' <param name="editable">True if the ComboBox for this column is not to be set as DropDownList.</param>
  ''' <param name="propName">The EnumDisplayValue property name to use in generating descriptions for enum items (see Util.GetEnumDisplayValue).</param>
  ''' <param name="exclusionFunc">An optional predicate on objects of enumT which indicates if the value should be excluded from consideration.  Values for which this returns true are excluded, and vice-versa.  Null results in no exclusions.</param>
  ''' <returns>String of list values.</returns>
  ''' <remarks></remarks>
  ''' <exception cref="ApplicationError">Given T is not an enumeration type.</exception>
  Private Function GetEnumComboListImpl(Of T)(enumT As Type,
                                                Optional editable As Boolean = False,
                                                Optional propName As String = "Name",
                                                Optional exclusionFunc As Func(Of T, Boolean) = Nothing) As String
    If Not enumT.IsEnum Then Throw New ApplicationError("Cannot use GetEnumComboListImpl on a type that is not an enumeration type.")
    ' A leading pipe marks the combo list as editable, as the editable parameter describes.
    ' Example: an enumeration with members A and B gives "|A|B" when editable and "A|B" otherwise.
    Dim result = If(editable, "|", "")
    ' Enum.GetValues returns values in ascending order of their unsigned magnitude. T must be
    ' Object or enumT itself, or the loop cast throws InvalidCastException; the generic public
    ' overloads pass GetType(T), so they always match.
    For Each f As T In System.Enum.GetValues(enumT)
      If exclusionFunc Is Nothing OrElse Not exclusionFunc(f) Then
        'Get the display value for this enum value
        Dim v = Common.Util.UtilFuncs.GetEnumDisplayValue(enumT, f.ToString(), propName)
        ' A Nothing display value falls back to the member name.
        If v Is Nothing Then v = f.ToString()
        ' The pipe separates entries, so a display value containing "|" splits into extra entries.
        result &= v & "|"
      End If
    Next
    ' TrimEnd drops the separator left after the last entry. It removes every trailing pipe,
    ' including one that ends the last display value.
    result = result.TrimEnd("|"c)
    Return result
  End Function


  ''' <summary>Takes an IReadOnlyCollection containing elements of type T and returns a predicate function for use in functions like GetEnumDataMap.</summary>
  ''' <typeparam name="T">The type to work with.</typeparam>
  ''' <param name="from">The collection of excluded objects or null if there should be no exclusions.</param>
  ''' <returns>A predicate function returning true for elements of in the from collection.</returns>
  Private Function MakeExclusionFunc(Of T)([from] As IReadOnlyCollection(Of T)) As Func(Of T, Boolean)
    ' The collection is read on each call, not copied, and a Nothing collection excludes nothing.
    Return Function(it As T) [from] IsNot Nothing AndAlso [from].Contains(it)
  End Function
#End Region

#Region "Row Delete Interrupt"
  ''' <summary>This method creates a new instance of GridRowDeleteInterrupter for grid.</summary>
  ''' <typeparam name="ItemT">The type of the items bound to the rows.</typeparam>
  ''' <param name="grid">The grid whose row deletions to interrupt.</param>
  ''' <returns>The instance of GridRowDeleteInterrupter that handles future activity for this mixin.</returns>
  ''' <remarks></remarks>
  Public Function RegisterGridForRowDeleteInterrupt(Of ItemT)(grid As C1FlexGrid) As GridRowDeleteInterrupter(Of ItemT)
    Return New GridRowDeleteInterrupter(Of ItemT)(grid)
  End Function

  ''' <summary>Provides a mechanism for interrupting the (row) delete operations and handles
  ''' them instead by having a Remove call on the bound collection.</summary>
  ''' <typeparam name="ItemT">The type of the items bound to the rows. Used to discern if data 
  ''' is present and to call Remove</typeparam>
  ''' <remarks></remarks>
  Public Class GridRowDeleteInterrupter(Of ItemT)
    ''' <summary>
    ''' No Detach is offered, so the handler stays hooked for as long as the grid holds it.
    ''' </summary>
    Private WithEvents myGrid As C1FlexGrid
    Private Sub myGrid_BeforeDeleteRow(sender As Object, e As RowColEventArgs) Handles myGrid.BeforeDeleteRow
      'If an object is bound to the row, the standard delete is cancelled and the
      ' object is removed from the collection the grid is bound to instead.
      Dim bindTo = TryCast(myGrid.DataSource, ICollection(Of ItemT))
      ' When the DataSource is not an ICollection of ItemT, the grid's normal delete proceeds.
      If bindTo Is Nothing Then Return

      ' Header rows and out-of-range indices give Nothing here, so the normal delete runs for
      ' them.
      Dim item = GetBoundRowItem(Of ItemT)(myGrid, e.Row)
      If item Is Nothing Then Return  ' Then just allow the standard delete and forget

      ' The grid's own delete is cancelled before the item is removed from the bound collection,
      ' so the row is not deleted twice.
      e.Cancel = True
      bindTo.Remove(item)
    End Sub
#Region "Constructor"
    ''' <summary>Constructor; sets myGrid to forGrid.</summary>
    ''' <param name="forGrid">The grid to use for this instance of GridRowDeleteInterrupter as myGrid.</param>
    ''' <remarks>Only C1.Win.C1FlexGrid instances can be used for forGrid.</remarks>
    Public Sub New(forGrid As C1FlexGrid)
      myGrid = forGrid
    End Sub
#End Region
  End Class
#End Region
#Region "Whole Row/Col Manipulators"

  ''' <summary>On a right click, adjusts the selection of the grid to the clicked cell.</summary>
  ''' <param name="sender">The grid to manipulate.</param>
  ''' <param name="args">The arguments containing the position of the click.</param>
  ''' <remarks></remarks>
  Public Sub ManageRightClickSelection(sender As Object, args As MouseEventArgs)
    ' Only right clicks change the selection.
    If args.Button = MouseButtons.Right Then ManageRightClickSelection(DirectCast(sender, C1FlexGrid), args.X, args.Y)
  End Sub

  ''' <summary>Adjusts the selection of the grid to the cell at the given position.</summary>
  ''' <param name="grid">The grid to manipulate.</param>
  ''' <param name="xPos">The x coordinate where the menu pops up.</param>
  ''' <param name="yPos">The y coordinate where the menu pops up.</param>
  ''' <param name="wholeRowsOnly">True to select whole rows.</param>
  ''' <remarks>Note that the selection must be contiguous.</remarks>
  Public Sub ManageRightClickSelection(grid As C1FlexGrid, xPos As Integer, yPos As Integer,
                                              Optional wholeRowsOnly As Boolean = False, Optional wholeColsOnly As Boolean = False)
    Dim hti = grid.HitTest(xPos, yPos)
    ' A click outside the rows clears the cursor row and goes no further.
    If hti.Row >= grid.Rows.Count OrElse hti.Row < 0 Then ' choosing just a col is an error
      grid.Row = -1
      Return
    End If
    If hti.Column >= grid.Cols.Count OrElse hti.Column < 0 Then ' choosing just a row is an error
      grid.Col = -1
      Return
    End If
    Dim rw = grid.Rows(hti.Row), c = grid.Cols(hti.Column)
    ManageRightClickSelection(grid, rw, c, wholeRowsOnly, wholeColsOnly)
  End Sub


  ''' <summary>Adjusts the selection of the grid to the given cell, selecting whole rows or
  ''' columns where requested.</summary>
  ''' <param name="grid">The grid to manipulate.</param>
  ''' <param name="r">The Row upon which the menu pops up.</param>
  ''' <param name="c">The Column upon which the menu pops up.</param>
  ''' <param name="wholeRowsOnly">True to select whole rows.</param>
  ''' <param name="wholeColsOnly">True to select whole columns.</param>
  ''' <remarks>Note that the selection must be contiguous.</remarks>
  Public Sub ManageRightClickSelection(grid As C1FlexGrid, r As Row,
                                                        c As Column, Optional wholeRowsOnly As Boolean = False,
                                                        Optional wholeColsOnly As Boolean = False, Optional suspendUpdating As Boolean = True)
    If suspendUpdating Then grid.BeginUpdate()
    Try
      ' Tested before any change, so a click inside the current selection keeps it and only widens
      ' it to whole rows or columns when asked.
      Dim isInSelection = grid.Selection.Contains(r.Index, c.Index)

      Dim selectRng = grid.Selection
      If isInSelection Then
        If wholeRowsOnly Then SelectRowRange(grid, selectRng.r1, selectRng.r2)
        If wholeColsOnly Then SelectColRange(grid, selectRng.c1, selectRng.c2)

      ElseIf IsRowHeader(grid, c.Index, r.Index) Then
        If IsColumnHeader(grid, c.Index, r.Index) Then
          ' The top-left corner is both a row and a column header, and clicking it clears the
          ' selection.
          grid.Select(-1, -1, -1, -1)
        Else
          ' A row header outside the current selection selects just that row. Inside the
          ' selection, the selection is kept unless whole rows are requested.
          If Not selectRng.ContainsRow(r.Index) Then
            SelectRow(grid, r.Index)
          ElseIf wholeRowsOnly Then
            SelectRowRange(grid, selectRng.r1, selectRng.r2)
          End If
        End If

      ElseIf IsColumnHeader(grid, c.Index, r.Index) Then
        ' A column header outside the current selection selects just that column. Inside it, the
        ' selection is widened only when whole columns are requested.
        If Not selectRng.ContainsCol(c.Index) Then
          SelectCol(grid, c.Index)
        ElseIf wholeColsOnly Then
          SelectColRange(grid, selectRng.c1, selectRng.c2)
        End If

      Else
        ' On a data cell the cursor moves to the cell, unless whole rows or columns are requested
        ' and not yet selected.
        If wholeRowsOnly AndAlso Not IsWholeRowSelected(grid, selectRng, r.Index) Then
          SelectRow(grid, r.Index)
        Else
          grid.Row = r.Index
        End If

        If wholeColsOnly AndAlso Not IsWholeColumnSelected(grid, selectRng, c.Index) Then
          SelectCol(grid, c.Index)
        Else
          grid.Col = c.Index
        End If
      End If
    Finally
      If suspendUpdating Then grid.EndUpdate()
    End Try
  End Sub
#End Region
End Module
End Namespace
