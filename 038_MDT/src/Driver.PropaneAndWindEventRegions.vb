Option Strict On
Option Explicit On
Option Infer On

Imports Common.Events.UtilFuncs
Imports Common.Reflection.ReflectionUtil
Imports Common.DataManagement
Imports Common.Logging.LogUtil
Imports Common.Util.TypeNameUtil
Imports Common.Util.CloneUtil
Imports Common.Tuples.ValueTuple.ValueTupleUtil
Imports Common.Util
Imports Common.Util.ProvideUtil
Imports Common.Exceptions.ExceptionUtil
Imports Common.Databinding
Imports Common.Util.CollectionUtil
Imports Common.Events

Partial Public NotInheritable Class Driver
    Inherits Common.Entities.Entity


#Region "Events"

#Region "PropaneTank Events"

#Region "MovePropaneGeneratorSpecification"

#End Region 'MovePropaneGeneratorSpecification

#End Region 'PropaneTank Events

#Region "WindGenerator Specification Events"

#Region "AddWindGeneratorSpecification Events"

#End Region 'AddWindGeneratorSpecification Events

#Region "RemoveWindGenertorSpecification Events"

#End Region 'RemoveWindGeneratorSpecification Events

#Region "MoveWindGeneratorSpecification Events"

#End Region 'MoveWindGeneratorSpecification Events

#End Region 'WindGenerator Specification Events

#End Region 'Events

End Class
