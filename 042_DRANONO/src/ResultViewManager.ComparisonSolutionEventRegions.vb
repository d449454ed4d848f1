Option Explicit On
Option Infer Off

Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events

Partial Public Class ResultViewManager
    Inherits Common.Entities.Entity

#Region "Color Filters (GLOS-482)"

#End Region

#Region "Added Comparison Solution (GTMO-29)"
#Region "AddingComparisonSolution?"

#End Region
#Region "AfterAddingComparisonSolution?"

#End Region
#Region "AddedComparisonSolution?"

#End Region
#Region "AddComparisonSolutionCanceled?"

#End Region
#End Region

#Region "Removed Comparison Solution (GTMO-29)"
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
