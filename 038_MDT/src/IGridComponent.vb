Imports System.Drawing
Imports Common.Collections
Imports Common.Identified
Imports Common.Util
Imports Common.Entities

''' <summary>
''' Defines the behavior of objects which represent
''' sites on the grid - including bus, transformers, links,
''' load, micro-sources, and shunts.
''' </summary>
Public Interface IGridComponent
    Inherits IUniquelyIdentified

#Region " PROPERTIES "

#Region " OPTION MANAGEMENT "

    ' === IN COMPLEX OPTION ===
    ' indicates if the component is being represented by a complex option;
    ' if so that option is given by IN_OPTION and the method by which it
    ' is managed is determined by that complex option's IS_USED_IN_PROGRAM
    ' property - if that property for IN_OPTION is false, then the option is
    ' ignored and the grid element behaves as if it were not in an option; 
    ' otherwise, the GRID_ELEMENT essentially when shifting directly from one
    ' element of the option to another, instead rerouting through the 
    ' IN_OPTION's ELEMENT type.
    ReadOnly Property IsInComplexOption As Boolean

    ''' <summary>
    ''' Read together with IsInComplexOption above. An IComplexOption's Owner may be another
    ''' option or the current microgrid.
    ''' </summary>
    ReadOnly Property ComplexOption As IComplexOption

#End Region

#End Region

End Interface
