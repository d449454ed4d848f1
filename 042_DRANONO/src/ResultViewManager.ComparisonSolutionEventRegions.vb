Option Explicit On
Option Infer Off

Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events

Partial Public Class ResultViewManager
    Inherits Common.Entities.Entity

#Region "Color Filters"

#End Region

#Region "Added Comparison Solution"
#Region "AddingComparisonSolution?"

#End Region
#Region "AfterAddingComparisonSolution?"

#End Region
#Region "AddedComparisonSolution?"

#End Region
#Region "AddComparisonSolutionCanceled?"

#End Region
#End Region

#Region "Removed Comparison Solution"
#Region "RemovingComparisonSolution?"

#End Region
#Region "AfterRemovingComparisonSolution?"

#End Region
#Region "RemovedComparisonSolution?"

#End Region
#Region "RemoveComparisonSolutionCanceled?"

#End Region
#End Region
End Class
