Imports Common.Logging

Partial Public Interface IVariableExtractor
    Inherits IParamVarExtractor, IVarConfigExtractor

End Interface

Partial Public Interface IParamVarExtractor
    ''' <summary>
    ''' Every method takes the parameter study configuration. All but GetInitialIterableEntity
    ''' also take the site entity to work on.
    ''' </summary>
    Function FindOrCreateStepConfigMap(prsCfg As ParameterStudyConfig, forEntity As ISiteEntity) As IOptionSelectionMap

    Function GetInitialIterableEntity(prsCfg As ParameterStudyConfig) As ISiteEntity

    Function FindIterableSubEntity(prsCfg As ParameterStudyConfig, forEntity As ISiteEntity) As ISiteEntity

    ''' <summary>
    ''' Callers should use the map that is returned, not assume that spaceMap was changed in
    ''' place.
    ''' </summary>
    Function UpdateStepConfigMap(prsCfg As ParameterStudyConfig, forEntity As ISiteEntity, spaceMap As IOptionSelectionMap) As IOptionSelectionMap

    Function FindVarConfigInPrs(prsCfg As ParameterStudyConfig, forEntity As ISiteEntity) As IComplexOption

    Function FindDesOptMapCurrValue(prsCfg As ParameterStudyConfig, forEntity As ISiteEntity, val As IComplexOption) As IOptionRealization

    ' ReplaceRealizationSelIfNecessary(prsCfg As ParameterStudyConfig...) removed from interface.  Total kluge.  
    ' It was to handle the case in which during stepping the generator radio button selections
    ' need to be changed.  But the site creation should not be adjusting the configurations.  
    ' Rather, the stepping UI should alter it once, before stepping, if steppable.

End Interface
