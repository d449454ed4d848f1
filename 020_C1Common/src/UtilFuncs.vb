Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports Common.Logging
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Shared helpers for grid header tips and for loading one icon per log category; not
''' instantiable.
''' </summary>
Public Module UtilFuncs

#Region "Methods"

    '''----------------------------------------------------------------------------------
    ''' <summary>
    ''' Handles Tooltip display for outstanding errors/problems on a grid cell (object)
    ''' </summary>
    ''' <param name="grid">the grid whose cell shall get an error tooltip</param>
    ''' <param name="propDescs">The description of cfgCache property used for every gridCell object</param>
    ''' <param name="toolTip">The tooltip shown for error cells</param>
    ''' <param name="errIconWdth">Width reserved for drawing error icon in grid + cell
    ''' in which the problem mentioned in the tip was found</param>
    ''' <param name="e">System.Windows.Forms.MouseEventArgs from parent's event handler
    ''' used for activation</param>
    ''' <param name="setNothing">True if empty string shall be set as tool tip text
    ''' rather than doing nothing</param>
    ''' <returns>True if a tooltip currently should be displayed</returns>
    '''----------------------------------------------------------------------------------
    <Extension()> Public Function HandleAllToolTip(
            grid As C1.Win.C1FlexGrid.C1FlexGrid,
            propDescs As Common.Collections.IReadOnlyDictionary(Of String, String),
            toolTip As ToolTip,
            errIconWdth As Integer,
            e As MouseEventArgs, Optional setNothing As Boolean = True,
            Optional numErrs As Integer = 8
        ) As Boolean

        Dim gridRow As Integer = grid.MouseRow
        Dim gridCol As Integer = grid.MouseCol
        Dim isColHdr As Boolean = C1Common.FlexGrid.UtilFuncs.IsColumnHeader(grid, gridCol, gridRow)
        Dim isRowHdr As Boolean = C1Common.FlexGrid.UtilFuncs.IsRowHeader(grid, gridCol, gridRow)

        'no tooltip if neither column nor row header was clicked
        If Not isColHdr And Not isRowHdr Then
            If setNothing Then
                toolTip.SetToolTip(grid, Nothing)
            End If

            Return False
        End If

        If isColHdr Then
            Dim fldNme As String = grid.Cols(gridCol).Name
            Dim descRes As String = Nothing
            Dim resb As Boolean = False

            If propDescs IsNot Nothing Then
                resb = propDescs.TryGetValue(fldNme, descRes)
            End If

            ' With no description found and setNothing set, descRes is still Nothing, so this
            ' clears the tip; without setNothing the previous tip is left as it was.
            If resb OrElse setNothing Then
                toolTip.SetToolTip(grid, descRes)
            End If

            Return resb
        Else
            'clicked on row header
            Dim row As Row = grid.Rows(gridRow)

            'distance all the cells should adhere to
            If e.X > errIconWdth + 2 Then
                'mouse too far to the right
                If setNothing Then
                    toolTip.SetToolTip(grid, Nothing)
                End If

                Return False
            End If

            ' The row's UserData holds the record whose problems are listed; a row without one
            ' shows no tip.
            Dim rwObj As Object = row.UserData

            If rwObj Is Nothing Then
                If setNothing Then
                    toolTip.SetToolTip(grid, Nothing)
                End If

                Return False
            End If

            Dim txt As String = Nothing

            ' A Log is formatted with numErrs (default 8); any other object uses its own
            ' ToString.
            If TypeOf rwObj Is Common.Logging.Log Then
                txt = CType(rwObj, Log).ToString(numErrs)
            Else
                txt = rwObj.ToString()
            End If

            ' The tip is set even if the text is empty, and True is returned for any row with
            ' UserData.
            toolTip.SetToolTip(grid, txt)
            Return True
        End If
    End Function

    '''----------------------------------------------------------------------------------
    ''' <summary>
    ''' Handles Tooltip display for outstanding errors/problems on a grid cell (object)
    ''' </summary>
    ''' <param name="grid">the grid whose cell shall get an error tooltip</param>
    ''' <param name="propDescs">The description of cfgCache property used for every gridCell object</param>
    ''' <param name="toolTip">The tooltip shown for error cells</param>
    ''' <param name="errIconWdth">Width reserved for drawing error icon in grid + cell
    ''' in which the problem mentioned in the tip was found</param>
    ''' <param name="e">System.Windows.Forms.MouseEventArgs from parent's event handler
    ''' used for activation</param>
    ''' <param name="setNothing">True if empty string shall be set as tool tip text
    ''' rather than doing nothing</param>
    ''' <returns>True if a tooltip currently should be displayed</returns>
    '''----------------------------------------------------------------------------------
    <Extension()> Public Function HandleAllToolTip(
            grid As C1.Win.C1FlexGrid.C1FlexGrid,
            propDescs As Common.Collections.IReadOnlyDictionary(Of String, String),
            toolTip As C1SuperTooltip,
            errIconWdth As Integer,
            e As MouseEventArgs, Optional setNothing As Boolean = True, Optional showTags As Boolean = False,
            Optional showCats As Boolean = True, Optional numErrs As Integer = 8,
            Optional htmlIfyMsg As Boolean = True
        ) As Boolean

        Dim gridRow As Integer = grid.MouseRow
        Dim gridCol As Integer = grid.MouseCol
        Dim isColHdr As Boolean = C1Common.FlexGrid.UtilFuncs.IsColumnHeader(grid, gridCol, gridRow)
        Dim isRowHdr As Boolean = C1Common.FlexGrid.UtilFuncs.IsRowHeader(grid, gridCol, gridRow)

        'no tooltip if neither column nor row header was clicked
        If Not isColHdr And Not isRowHdr Then
            If setNothing Then
                toolTip.SetToolTip(grid, Nothing)
            End If

            Return False
        End If

        If isColHdr Then
            Dim fldNme As String = grid.Cols(gridCol).Name
            Dim descRes As String = Nothing
            Dim resb As Boolean = False

            If propDescs IsNot Nothing Then
                resb = propDescs.TryGetValue(fldNme, descRes)
            End If

            If resb Then
                ' The text is only set when it differs, so repeated mouse moves over the same
                ' header leave the shown tip untouched; "<>" treats Nothing and "" as equal.
                If toolTip.GetToolTip(grid) <> descRes Then
                    toolTip.SetToolTip(grid, descRes)
                End If
            ElseIf setNothing AndAlso Not String.IsNullOrEmpty(toolTip.GetToolTip(grid)) Then
                toolTip.SetToolTip(grid, Nothing)
            End If

            Return resb
        Else
            'clicked on row header
            Dim row As Row = grid.Rows(gridRow)

            'distance all the cells should adhere to
            If e.X > errIconWdth + 2 Then
                'mouse too far to the right
                If setNothing Then
                    toolTip.SetToolTip(grid, Nothing)
                End If

                Return False
            End If

            Dim rwObj As Object = row.UserData

            If rwObj Is Nothing Then
                If setNothing Then
                    toolTip.SetToolTip(grid, Nothing)
                End If

                Return False
            End If

            Dim txt As String = Nothing

            If TypeOf rwObj Is Common.Logging.Log Then
                ' Logs become an HTML table for the super tooltip; the tag, category, count
                ' and HTML-escaping options are passed straight through.
                txt = Common.Logging.UtilFuncs.HTMLTabularLogData(CType(rwObj, Log), showTags, showCats, numErrs, htmlIfyMsg)
            Else
                txt = rwObj.ToString()
            End If

            ' Same compare-before-set as for column headers, so moving within one row header
            ' does not reset the tip.
            If toolTip.GetToolTip(grid) <> txt Then
                toolTip.SetToolTip(grid, txt)
            End If

            Return True
        End If
    End Function

    ''' <summary>
    ''' Installs error icon images for the actual categories configured in the 
    ''' <see cref="Common.Logging.LogCategories">categories</see> enumeration.
    ''' The images shall be provided under the names acquired by using the ToString
    ''' method of every enum value
    ''' </summary>
    Public Sub InstallErrorIcons(ilErrors As ImageList)
        Dim cats As Common.Collections.IReadOnlyList(Of LogCategories) = LogEntry.Categories

        ' Categories are added last to first; images are meant to be looked up by the category
        ' name key, not by position.
        For idx As Integer = cats.Count - 1 To 0 Step -1
            ilErrors.Images.Add(cats(idx).ToString(), LogEntry.Icon(cats(idx)))
        Next
    End Sub

    ''' <summary>
    ''' Installs error icon images for the actual categories configured in the 
    ''' <see cref="Common.Logging.LogCategories">categories</see> enumeration.
    ''' The images shall be provided under the names acquired by using the ToString
    ''' method of every enum value
    ''' </summary>
    Public Sub InstallErrorIcons(intoTip As C1SuperTooltip)
        Dim cats As Common.Collections.IReadOnlyList(Of LogCategories) = LogEntry.Categories

        For idx As Integer = cats.Count - 1 To 0 Step -1
            ' This overload always uses 16 x 16 images.
            intoTip.Images.Add(cats(idx).ToString(), LogEntry.IconImage(cats(idx), 16, 16))
        Next
    End Sub

    ''' <summary>
    ''' Installs error icon images for the actual categories configured in the 
    ''' <see cref="Common.Logging.LogCategories">categories</see> enumeration.
    ''' The images shall be provided under the names acquired by using the ToString
    ''' method of every enum value
    ''' </summary>
    ''' <param name="wdth">width of the icon image</param>
    ''' <param name="hght">height of the icon image</param>
    Public Sub InstallErrorIcons(intoTip As C1SuperTooltip, wdth As Integer, hght As Integer)
        Dim cats As Common.Collections.IReadOnlyList(Of LogCategories) = LogEntry.Categories

        For idx As Integer = cats.Count - 1 To 0 Step -1
            intoTip.Images.Add(cats(idx).ToString(), LogEntry.IconImage(cats(idx), wdth, hght))
        Next
    End Sub

    ''' <summary>
    ''' Installs error icon images for the actual categories configured in the 
    ''' <see cref="Common.Logging.LogCategories">categories</see> enumeration.
    ''' The images shall be provided under the names acquired by using the ToString
    ''' method of every enum value
    ''' </summary>
    ''' <param name="imgSze">size of the icon image</param>
    Public Sub InstallErrorIcons(intoTip As C1SuperTooltip, imgSze As Size)
        ' Size overload; same behaviour as passing width and height separately.
        InstallErrorIcons(intoTip, imgSze.Width, imgSze.Height)
    End Sub

#End Region

#Region "Construction"

    ''' <summary>
    ''' A module is never instantiated; this empty Sub New is its shared constructor.
    ''' </summary>
    Sub New() 'this is an utility class
    End Sub

#End Region

End Module
