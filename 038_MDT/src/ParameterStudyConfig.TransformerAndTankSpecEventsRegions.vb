Partial Public Class ParameterStudyConfig

#Region "Events"

#Region "TransformerSpec"

#End Region 'TransformerSpec

#Region "DieselTankSpec"

#End Region 'DieselTankSpec

#Region "PropaneTankSpec"

#End Region 'PropaneTankSpec

#End Region 'Events

End Class
