Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity
    Implements IComplexOption

#Region "Events"

#Region "Propane Tanks"

#End Region 'Propane Tanks

#Region "Thermal Loads"

#End Region 'Thermal Loads

#End Region 'Events

End Class
