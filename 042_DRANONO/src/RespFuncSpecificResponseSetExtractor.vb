Imports Common.Exceptions

''' <summary>
''' ResponseSet extractor (<see cref="IResponseSetExtractor"/>) that extracts the <see cref="ResponseSet"/> of the provided
''' <see cref="ResponseFunction"/> from the <see cref="SOSUpgradeConfiguration"/> of which it belongs.
''' That is, for an input <see cref="ResponseFunction"/> that is an <see cref="ISOSEntity"/>, the input <see cref="SOSUpgradeConfiguration"/>
''' is treated as the <see cref="ResponseSet"/> to return and the provided <see cref="ResponseFunction"/> is ignored, for
''' an input <see cref="ResponseFunction"/> that is an <see cref="IModelEntity"/>, it calls <see cref="SOSUpgradeConfiguration.DeployedResponse"/>
''' for that entity to get the <see cref="ResponseSet"/>, and if the response function is an <see cref="IEchelonEntity"/>, it calls
''' <see cref="SOSUpgradeConfiguration.EchelonResponse(Echelon)"/> for the desired echelon.
''' </summary>
Public Class RespFuncSpecificResponseSetExtractor
    Implements IResponseSetExtractor

    ''' <summary>
    ''' Holds no fields, so this one shared instance can serve every caller.
    ''' </summary>
    Public Shared ReadOnly INSTANCE As New RespFuncSpecificResponseSetExtractor()

    Public Sub New()
    End Sub

    Default Public ReadOnly Property ResponseSet(ByVal fromConfig As SOSUpgradeConfiguration,
                                         Optional ByVal forRespFunc As ResponseFunction = Nothing) As ResponseSet Implements IResponseSetExtractor.ResponseSet
        Get
            ' A null response function throws instead of falling back to the configuration itself.
            If (forRespFunc Is Nothing) Then
                Throw New ApplicationError("Cannot extract a response set from the RespFuncSpecificResponseSetExtractor using a null response function.")
            End If

            ' The checks run in the order ISOSEntity, IModelEntity, IEchelonEntity. A response
            ' function that implements more than one is resolved by the first match, and
            ' ExtractionEntity must keep the same order.
            Dim sosEnt As ISOSEntity = TryCast(forRespFunc, ISOSEntity)
            If (sosEnt IsNot Nothing) Then
                'If forRespFunc is an ISOSEntity and fromConfig is a
                '  SystemImprovementAction, then the SystemImprovement == the SystemImprovementAction,
                '  and so we can just return fromConfig.  However, if 
                '  fromConfig is a portfolio, we expect the caller to have
                '  used the correct overload of PerformComputation that
                '  provides a SystemImprovement (which is a SOSUpgradeConfiguration)
                '  instead of a PortfolioIRSchedule (which is not).  Thus, in
                '  either case, we can just return fromConfig.
                Return fromConfig
            Else
                Dim modEnt As IModelEntity = TryCast(forRespFunc, IModelEntity)
                If (modEnt IsNot Nothing) Then
                    ' Indexes the configuration by the entity's model to get that model's set.
                    Return fromConfig(modEnt.Model)
                Else
                    Dim echEnt As IEchelonEntity = TryCast(forRespFunc, IEchelonEntity)
                    If (echEnt IsNot Nothing) Then
                        Return fromConfig.EchelonResponse(echEnt.Echelon)
                    Else
                        ' Any other kind of response function is rejected here rather than
                        ' defaulting to the whole configuration.
                        Throw New ApplicationError("Encountered a response function that is not known to be any of an ISOSEntity, IModelEntity, or IEchelonEntity.  While being one of these is not a requirement of response functions, it is a requirement of the RespFuncSpecificResponseSetExtractor.")
                    End If
                End If
            End If
        End Get

    End Property

    ''' <summary>
    ''' Returns the entity whose response set ResponseSet would pick, so both must test the
    ''' interfaces in the same order.
    ''' </summary>
    Public Shared ReadOnly Property ExtractionEntity(ByVal forRespFunc As ResponseFunction) As Common.Entities.IEntity
        Get
            If (forRespFunc Is Nothing) Then
                Throw New ApplicationError("Cannot determine the extraction entity using the RespFuncSpecificResponseSetExtractor given a null response function.")
            End If

            Dim sosEnt As ISOSEntity = TryCast(forRespFunc, ISOSEntity)
            If (sosEnt IsNot Nothing) Then
                Return sosEnt.SystemOfSystems
            Else
                Dim modEnt As IModelEntity = TryCast(forRespFunc, IModelEntity)
                If (modEnt IsNot Nothing) Then
                    Return modEnt.Model
                Else
                    Dim echEnt As IEchelonEntity = TryCast(forRespFunc, IEchelonEntity)
                    If (echEnt IsNot Nothing) Then
                        Return echEnt.Echelon
                    Else
                        Throw New ApplicationError("Encountered a response function that is not known to be any of an ISOSEntity, IModelEntity, or IEchelonEntity.  While being one of these is not a requirement of response functions, it is a requirement of the RespFuncSpecificResponseSetExtractor.")
                    End If
                End If
            End If
        End Get
    End Property

End Class
