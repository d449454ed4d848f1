#Region "Imports statements"
Imports System.Xml

Imports Common
Imports Common.XML.UtilFuncs
Imports Common.Serialization
Imports Common.Serialization.XMLSerializer
Imports Common.Time
Imports Common.Undo
Imports Common.Entities
Imports Common.Collections
Imports Common.Reflection
Imports Common.Logging
#End Region

Partial Public Class XMLSerializer
    Inherits Common.Serialization.XMLSerializer

#Region " Write "

#Region " SOS "

    ''' <summary>
    ''' Writes SOS archive to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The SOS archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteSOSData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                             Optional ByVal errLog As Log = Nothing) As Log

        ' All SOS content goes under one SystemOfSystems element. The structure node data is
        ' written first, so the shared base fields come before the SOS fields in the XML.
        Dim sysOfSystems As XmlNode = AddElement(under, "SystemOfSystems")
        errLog = WriteStructureNodeData(reader, into, sysOfSystems, errLog)

        'NOTE: UtilizationRate, MTBCM, and MTTR are calculated properties
        AddElement(sysOfSystems, "UseSuboptionDependencies", reader.GetBoolean("UseSuboptionDependencies"))
        AddElement(sysOfSystems, "UseTechnologyOptions", reader.GetBoolean("UseTechnologyOptions"))
        AddElement(sysOfSystems, "UseTechnologyVariables", reader.GetBoolean("UseTechnologyVariables"))
        AddElement(sysOfSystems, "UseTechnologyAreas", reader.GetBoolean("UseTechnologyAreas"))

        ' The "d" format asks for the short date only, so any time of day on StartDate is not
        ' written.
        Dim startDate = reader.GetDate("StartDate")
        AddElement(sysOfSystems, "StartDate", startDate, "d")

        AddElement(sysOfSystems, "NumTimeIntervals", reader.GetInt32("NumTimeIntervals"))
        ' The stored byte is assigned straight to the Units enum with no range check. A byte
        ' that matches no defined Units member is still written as is.
        Dim units As Time.TimeAccumulation.Units = reader.GetByte("TimeUnits")
        AddElement(sysOfSystems, "TimeUnits", units)

        ' Multiplicities are grouped under one ModelMultiplicities container. A model's
        ' ComponentQuantity elements are not grouped this way. An empty dictionary still
        ' writes the empty container.
        Dim multiplicities As XmlNode = AddElement(sysOfSystems, "ModelMultiplicities")
        ' The archive must hold an IDictionary(Of Guid, Integer) under "Multiplicities". The
        ' For Each cannot run over Nothing.
        Dim modelMultiplicities As IDictionary(Of Guid, Integer) = reader.GetObject("Multiplicities")
        ' Each entry becomes one element whose text is the count, with the key as the ModelID
        ' attribute. For example, key g and value 3 give a Multiplicity element holding 3 with
        ' ModelID g. Output order is the dictionary's enumeration order.
        For Each modelMultiplicity In modelMultiplicities
            Dim modelMultiplicityElement = AddElement(multiplicities, "Multiplicity", modelMultiplicity.Value)
            AddAttribute(modelMultiplicityElement, "ModelID", modelMultiplicity.Key)
        Next

        ' Each section is appended in turn, so the child order of SystemOfSystems in the XML
        ' follows the order of these loops.
        Dim models As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(Model), False)
        For Each modelNode In models
            WriteModelData(modelNode, into, sysOfSystems, errLog)
        Next

        Dim sosConstraints As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSConstraint), False)
        For Each sosConstraintNode In sosConstraints
            WriteSOSConstraintData(sosConstraintNode, into, sysOfSystems, errLog)
        Next

        ' Each order list must be stored as an IReadOnlyCollection(Of Guid); any other stored
        ' type fails this CType. The four lists are told apart only by the element name passed
        ' to WriteConOrderData.
        Dim predefinedConstraintOrderReader = CType(reader.GetObject("PreDefConOrder"), IReadOnlyCollection(Of Guid))
        ' The ID order of the collection is written as it enumerates, so the order it keeps is
        ' carried into the XML.
        WriteConOrderData(into, sysOfSystems, "PreDefConOrder", predefinedConstraintOrderReader, errLog)

        Dim userDefinedConstraintOrderReader = CType(reader.GetObject("UserDefConOrder"), IReadOnlyCollection(Of Guid))
        WriteConOrderData(into, sysOfSystems, "UserDefConOrder", userDefinedConstraintOrderReader, errLog)

        Dim effConOrderReader = CType(reader.GetObject("EffConOrder"), IReadOnlyCollection(Of Guid))
        WriteConOrderData(into, sysOfSystems, "EffConOrder", effConOrderReader, errLog)

        Dim nonEffConOrderReader = CType(reader.GetObject("NonEffConOrder"), IReadOnlyCollection(Of Guid))
        WriteConOrderData(into, sysOfSystems, "NonEffConOrder", nonEffConOrderReader, errLog)

        ' Function, option, resource, variable and area children are fetched with True here,
        ' while models, SOS constraints and suboption dependencies use False. Keep each flag
        ' as it is when adding a section.
        Dim sosFunctions As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSFunction), True)
        For Each sosFunctionNode In sosFunctions
            WriteSOSFunctionData(sosFunctionNode, into, sysOfSystems, errLog)
        Next

        Dim sosTechnologyOptions As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSTechnologyOption), True)
        For Each sosTechnologyOptionNode In sosTechnologyOptions
            WriteSOSTechOptData(sosTechnologyOptionNode, into, sysOfSystems, errLog)
        Next

        Dim sosResources As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSResource), True)
        For Each sosResourceNode In sosResources
            WriteSOSResourceData(sosResourceNode, into, sysOfSystems, errLog)
        Next

        Dim sosTechnologyVariables As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSTechnologyVariable), True)
        For Each sosTechnologyVariableNode In sosTechnologyVariables
            WriteSOSTechVarData(sosTechnologyVariableNode, into, sysOfSystems, errLog)
        Next

        Dim sosTechnologyAreas As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSTechnologyArea), True)
        For Each sosTechnologyAreaNode In sosTechnologyAreas
            WriteSOSTechAreaData(sosTechnologyAreaNode, into, sysOfSystems, errLog)
        Next

        ' Suboption dependencies are written last at SOS level. Each one carries its own
        ' Necessitation or Obviation type attribute.
        Dim sosSuboptionDependencies As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSSuboptionDependency), False)
        For Each sosSuboptionDependencyNode In sosSuboptionDependencies
            WriteSOSSuboptionDependencyData(sosSuboptionDependencyNode, into, sysOfSystems, errLog)
        Next

        ' Only the log returned by WriteStructureNodeData is assigned back. The return values
        ' of the child writes in the loops are not kept.
        Return errLog
    End Function

#End Region 'SOS

#Region " Model "

    ''' <summary>
    ''' Writes ModelData as topLevelModel or subModel to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The Model archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteModelData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                               Optional ByVal errLog As Log = Nothing) As Log

        ' Entity data is written first, so the shared entity fields lead the Model element.
        Dim modelElement As XmlNode = AddElement(under, "Model")
        errLog = WriteEntityData(reader, into, modelElement, errLog)

        ' NOTE: UpdateExtendedProperties, DamagesPrimaryMission, DamagesSecondaryMission are calculated properties
        AddElement(modelElement, "UseFunctions", reader.GetBoolean("UseFunctions"))
        ' These flags are stored per model, separate from the SOS-level flags of the same
        ' names.
        AddElement(modelElement, "UseReliability", reader.GetBoolean("UseReliability"))
        AddElement(modelElement, "UseResources", reader.GetBoolean("UseResources"))
        AddElement(modelElement, "UseSuboptionDependencies", reader.GetBoolean("UseSuboptionDependencies"))
        AddElement(modelElement, "UseTechnologyOptions", reader.GetBoolean("UseTechnologyOptions"))
        AddElement(modelElement, "UseTechnologyVariables", reader.GetBoolean("UseTechnologyVariables"))
        AddElement(modelElement, "UseTechnologyAreas", reader.GetBoolean("UseTechnologyAreas"))
        AddElement(modelElement, "IsSelected", reader.GetBoolean("IsSelected"))

        'NOTE: UtilizationRate, MTBCM, and MTTR are calculated properties
        AddElement(modelElement, "Utilization", reader.GetDouble("Utilization"))

        ' As at SOS level, the "d" format drops any time of day from the model's StartDate.
        Dim startDate as date = reader.GetDate("StartDate")
        AddElement(modelElement, "StartDate", startDate, "d")

        AddElement(modelElement, "NumTimeIntervals", reader.GetInt32("NumTimeIntervals"))
        ' The byte is assigned to the enum unchecked, the same as in WriteSOSData.
        Dim units as Time.TimeAccumulation.Units = reader.GetByte("TimeUnits")
        AddElement(modelElement, "TimeUnits", units)

        ' The archive must hold an IDictionary(Of Guid, Integer) under "ComponentQuantities".
        ' Each entry is written straight under the Model element with no container. An empty
        ' dictionary adds nothing.
        Dim modelComponentQuantities As IDictionary(Of Guid, Integer) = reader.GetObject("ComponentQuantities")
        For Each componentQuantity In modelComponentQuantities
            ' The quantity is the element text and the component's key goes in the ComponentID
            ' attribute.
            Dim componentQuantityElement = AddElement(modelElement, "ComponentQuantity", componentQuantity.Value)
            AddAttribute(componentQuantityElement, "ComponentID", componentQuantity.Key)
        Next

        ' Model constraints are written before the four order lists, as at SOS level.
        Dim modelConstraints As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelConstraint), False)
        For Each modelConstraintNode In modelConstraints
            WriteModelConstraintData(modelConstraintNode, into, modelElement, errLog)
        Next

        ' Each of these must be an IReadOnlyCollection(Of Guid); another stored type fails the
        ' CType.
        Dim predefinedConstraintOrderReader = CType(reader.GetObject("PreDefConOrder"), IReadOnlyCollection(Of Guid))
        WriteConOrderData(into, modelElement, "PreDefConOrder", predefinedConstraintOrderReader, errLog)

        Dim userDefinedConstraintOrderReader = CType(reader.GetObject("UserDefConOrder"), IReadOnlyCollection(Of Guid))
        WriteConOrderData(into, modelElement, "UserDefConOrder", userDefinedConstraintOrderReader, errLog)

        Dim effConOrderReader = CType(reader.GetObject("EffConOrder"), IReadOnlyCollection(Of Guid))
        WriteConOrderData(into, modelElement, "EffConOrder", effConOrderReader, errLog)

        Dim nonEffConOrderReader = CType(reader.GetObject("NonEffConOrder"), IReadOnlyCollection(Of Guid))
        WriteConOrderData(into, modelElement, "NonEffConOrder", nonEffConOrderReader, errLog)

        Dim modelComponents As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelComponent), True)
        For Each modelComponentNode In modelComponents
            WriteModelComponentData(modelComponentNode, into, modelElement, errLog)
        Next

        Dim modelFunctions As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelFunction), True)
        For Each modelFunctionNode In modelFunctions
            WriteModelFunctionData(modelFunctionNode, into, modelElement, errLog)
        Next

        ' Model options and shared model options are fetched and written in separate passes. A
        ' shared option is written by its own writer, which wraps a full ModelTechnologyOption
        ' element.
        Dim modelTechnologyOptions As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelTechnologyOption), True)
        For Each modelTechnologyOptionNode In modelTechnologyOptions
            WriteModelTechOptData(modelTechnologyOptionNode, into, modelElement, errLog)
        Next

        Dim sharedModelTechnologyOptions As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SharedModelTechnologyOption), True)
        For Each sharedModelTechnologyOptionNode In sharedModelTechnologyOptions
            WriteSharedModelTechOptData(sharedModelTechnologyOptionNode, into, modelElement, errLog)
        Next

        Dim modelTechnologyAreas As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelTechnologyArea), True)
        For Each modelTechnologyAreaNode In modelTechnologyAreas
            WriteModelTechAreaData(modelTechnologyAreaNode, into, modelElement, errLog)
        Next

        Dim modelTechnologyVariables As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelTechnologyVariable), True)
        For Each modelTechnologyVariableNode In modelTechnologyVariables
            WriteModelTechVarData(modelTechnologyVariableNode, into, modelElement, errLog)
        Next

        Dim modelSuboptionDependencies As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelSuboptionDependency), False)
        For Each modelSuboptionDependencyNode In modelSuboptionDependencies
            WriteModelSuboptionDependencyData(modelSuboptionDependencyNode, into, modelElement, errLog)
        Next

        ' Resources are the last section of a Model, whereas at SOS level they come before
        ' variables and areas. The loops set the XML child order.
        Dim modelResources As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelResource), False)
        For Each modelResourceNode In modelResources
            WriteModelResourceData(modelResourceNode, into, modelElement, errLog)
        Next

        'NOTE: ModelJammer archives are not written. All ModelJammers should have been defined as SOSResources.

        Return errLog
    End Function

#End Region 'Model

#Region " Function "

    ''' <summary>
    ''' Writes ModelFunction archive to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The ModelFunction archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteModelFunctionData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                       Optional ByVal errLog As Log = Nothing) As Log

        ' The ModelFunction element wraps the general function data, followed by its
        ' performance and then its reliability measures.
        Dim modelFunctionElement As XmlNode = AddElement(under, "ModelFunction")
        errLog = WriteFunctionData(reader, into, modelFunctionElement, errLog)

        'NOTE: IsSatisfied a calculated property

        Dim modelPerformMeasures As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelPerformanceMeasure), False)
        For Each performMeas In modelPerformMeasures
            WriteModelPerfMeasData(performMeas, into, modelFunctionElement, errLog)
        Next

        Dim modelReliabilityMeasures As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelReliabilityMeasure), False)
        For Each reliabilityMeas In modelReliabilityMeasures
            WriteModelRelMeasData(reliabilityMeas, into, modelFunctionElement, errLog)
        Next

        Return errLog
    End Function 'WriteModelFunctionData

#End Region 'Function

#Region " Component "

    ''' <summary>
    ''' Writes ModelComponent archive to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The ModelComponent archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteModelComponentData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument,
                                                        ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

        ' The ModelComponent element holds only a nested Component element.
        Dim modelComponentElement As XmlNode = AddElement(under, "ModelComponent")
        errLog = WriteComponentData(reader, into, modelComponentElement, errLog)

        'NOTE: Currently no ModelComponent properties

        Return errLog
    End Function

    ''' <summary>
    ''' Writes Component data to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The Component archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteComponentData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                   Optional ByVal errLog As Log = Nothing) As Log

        ' A Component is entity data followed by Downtime and FailureRate. Each is written by
        ' its helper under the element name passed as the third argument.
        Dim componentElement As XmlNode = AddElement(under, "Component")
        errLog = WriteEntityData(reader, into, componentElement, errLog)

        WriteTimeAccumulation(componentElement, reader.GetObject("Downtime"), "Downtime")
        WriteFailureRate(componentElement, reader.GetObject("FailureRate"), "FailureRate")

        Return errLog
    End Function 'WriteComponentData

#End Region 'Component

#Region " Dependency "

    ''' <summary>
    ''' Writes SOSSuboptionDependency data to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The SOSSuboptionDependency archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteSOSSuboptionDependencyData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                          Optional ByVal errLog As Log = Nothing) As Log

        ' The log is validated before any element is added for this dependency.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim sosSuboptDependency As XmlNode = AddElement(under, "SOSSuboptionDependency")

        ' The reader must also be an IArchiveNode for its entity type to be read. Otherwise
        ' this CType fails.
        Dim entityType As Type = CType(reader, IArchiveNode).EntityType
        ' "Unknown" stays when the entity type matches neither the Necessitation nor the
        ' Obviation SOS dependency type. The element is still written in that case.
        Dim typeString As String = "Unknown"
        ' Necessitation is tested first, so a type that passes both IsA checks is written as
        ' "Necessitation".
        If IsA(entityType, GetType(NecessitationSOSSuboptionDependency), False) Then
            typeString = "Necessitation"
        ElseIf IsA(entityType, GetType(ObviationSOSSuboptionDependency), False) Then
            typeString = "Obviation"
        End If

        ' The type goes on the wrapper element as an attribute. The nested SuboptionDependency
        ' element carries no type of its own.
        AddAttribute(sosSuboptDependency, "Type", typeString)

        errLog = WriteSuboptionDependencyData(reader, into, sosSuboptDependency, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Writes ModelSuboptionDependency archive data to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The ModelSuboptionDependency archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteModelSuboptionDependencyData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                          Optional ByVal errLog As Log = Nothing) As Log

        ' The log is validated before any element is added for this dependency.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim modelSuboptDependency As XmlNode = AddElement(under, "ModelSuboptionDependency")

        ' The reader must also be an IArchiveNode for its entity type to be read. Otherwise
        ' this CType fails.
        Dim entityType As Type = CType(reader, IArchiveNode).EntityType
        ' "Unknown" is kept when the type is neither a Necessitation nor an Obviation model
        ' dependency.
        Dim typeString As String = "Unknown"
        ' Necessitation is tested before Obviation, so it wins if both checks pass.
        If IsA(entityType, GetType(NecessitationModelSuboptionDependency), False) Then
            typeString = "Necessitation"
        ElseIf IsA(entityType, GetType(ObviationModelSuboptionDependency), False) Then
            typeString = "Obviation"
        End If

        AddAttribute(modelSuboptDependency, "Type", typeString)

        errLog = WriteSuboptionDependencyData(reader, into, modelSuboptDependency, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Writes SuboptionDependency archive data to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The SuboptionDependency archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteSuboptionDependencyData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                          Optional ByVal errLog As Log = Nothing) As Log

        ' Both SOS and model dependencies share this body. It holds the Dependency data, then
        ' the target ID, then the terms.
        Dim suboptDep As XmlNode = AddElement(under, "SuboptionDependency")
        errLog = WriteDependencyData(reader, into, suboptDep, errLog)

        ' There is a single target suboption per dependency. The terms that follow list the
        ' suboption IDs it depends on.
        AddElement(suboptDep, "TargetSuboptID", reader.GetGuid("TargetSuboptID"))

        Dim suboptDepTerms As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SuboptionDependencyTerm), True)
        For Each suboptDepTerm In suboptDepTerms
            WriteSuboptDepTermData(suboptDepTerm, into, suboptDep, errLog)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Writes SuboptionDependencyTerm archive data to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The SuboptionDependencyTerm to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteSuboptDepTermData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                             Optional ByVal errLog As Log = Nothing) As Log

        Dim suboptDepTerm As XmlNode = AddElement(under, "SuboptionDependencyTerm")
        ' The term's entity data is written before its suboption IDs.
        errLog = WriteEntityData(reader, into, suboptDepTerm, errLog)

        ' The archive must hold an IReadOnlyCollection(Of Guid) here. Each ID becomes its own
        ' SuboptionID element in enumeration order. An empty collection leaves the term with
        ' entity data only.
        Dim suboptIDs As IReadOnlyCollection(Of Guid) = CType(reader.GetObject("SuboptionIDs"), IReadOnlyCollection(Of Guid))
        For Each suboptID In suboptIDs
            AddElement(suboptDepTerm, "SuboptionID", suboptID)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Writes Dependency archive data to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The Dependency archive to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteDependencyData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                          Optional ByVal errLog As Log = Nothing) As Log

        ' The Dependency element holds only the response function data written under it.
        Dim dependencyElement = AddElement(under, "Dependency")

        errLog = WriteResponseFunctionData(reader, into, dependencyElement, errLog)

        Return errLog
    End Function

#End Region 'Dependency

#Region " Technology Option "

    ''' <summary>
    ''' Writes TechnologyOptionData as SOSTechnologyOption to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The SOSTechOption to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteSOSTechOptData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument,
                                              ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

        Dim sosTechOptionElement As XmlNode = AddElement(under, "SOSTechnologyOption")
        ' Shared technology option data is written first, then the suboptions, then the
        ' baseline ID.
        errLog = WriteTechOptionData(reader, into, sosTechOptionElement, errLog)

        Dim allSOSSuboptions As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(SOSTechnologySuboption), False)
        For Each sosSuboption In allSOSSuboptions
            ' Each child is routed by its entity type, so the reader must also be an
            ' IArchiveNode.
            Dim suboptType As Type = CType(sosSuboption, IArchiveNode).EntityType
            ' Only variants take the variant writer. Every other suboption type, known or not,
            ' falls through to the plain SOS suboption writer.
            If IsA(suboptType, GetType(SOSTechnologySuboptionVariant), False) Then
                WriteSOSSuboptVariantData(sosSuboption, into, sosTechOptionElement, errLog)
            Else
                WriteSOSSuboptionData(sosSuboption, into, sosTechOptionElement, errLog)
            End If
        Next

        ' The maintain-baseline ID follows all suboptions, so it is the last child of the
        ' option element.
        AddElement(sosTechOptionElement, "MaintainBaselineSuboptID", reader.GetGuid("MaintainBaselineSuboptID"))

        Return errLog
    End Function

    ''' <summary>
    ''' Writes SOSAreaData to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The SOSAreaData to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteSOSTechAreaData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument,
                                              ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

        Dim sosTechArea As XmlNode = AddElement(under, "SOSTechnologyArea")
        ' Common area data comes first. It is followed by one OptionID per option and then one
        ' VariableID per variable.
        errLog = WriteTechAreaData(reader, into, sosTechArea, errLog)

        ' The archive must hold an IEnumerable(Of Guid) under "Options". IDs are written in
        ' enumeration order, and none are written when it is empty.
        Dim technologyOptionIDs As IEnumerable(Of Guid) = CType(reader.GetObject("Options"), IEnumerable(Of Guid))
        For Each technologyOptionID In technologyOptionIDs
            AddElement(sosTechArea, "OptionID", technologyOptionID)
        Next

        ' The "Variables" entry must hold an IEnumerable(Of Guid). Each ID becomes one
        ' VariableID element.
        Dim technologyVariableIDs As IEnumerable(Of Guid) = CType(reader.GetObject("Variables"), IEnumerable(Of Guid))
        For Each technologyVariableID In technologyVariableIDs
            AddElement(sosTechArea, "VariableID", technologyVariableID)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Writes ModelTechnologyAreaData to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The ModelTechnologyAreaData to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteModelTechAreaData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument,
                                               ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

        Dim modelTechArea As XmlNode = AddElement(under, "ModelTechnologyArea")
        ' Model areas use the same layout as SOS areas: common area data, then OptionIDs, then
        ' VariableIDs.
        errLog = WriteTechAreaData(reader, into, modelTechArea, errLog)

        ' The archive must hold an IEnumerable(Of Guid) under "Options". An empty one writes
        ' no OptionID elements.
        Dim technologyOptionIDs As IEnumerable(Of Guid) = CType(reader.GetObject("Options"), IEnumerable(Of Guid))
        For Each technologyOptionID In technologyOptionIDs
            AddElement(modelTechArea, "OptionID", technologyOptionID)
        Next

        ' The "Variables" entry must hold an IEnumerable(Of Guid). Each ID becomes one
        ' VariableID element.
        Dim technologyVariableIDs As IEnumerable(Of Guid) = CType(reader.GetObject("Variables"), IEnumerable(Of Guid))
        For Each technologyVariableID In technologyVariableIDs
            AddElement(modelTechArea, "VariableID", technologyVariableID)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Both the SOS and model area writers call this. It writes a TechnologyArea element with
    ''' entity data and the IsExclusive flag.
    ''' </summary>
    Public Overridable Function WriteTechAreaData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument, ByVal under As XmlNode,
                                                       Optional ByVal errLog As Log = Nothing) As Log

        Dim techArea As XmlNode = AddElement(under, "TechnologyArea")
        errLog = WriteEntityData(reader, into, techArea, errLog)

        AddElement(techArea, "IsExclusive", reader.GetBoolean("IsExclusive"))

        Return errLog
    End Function 'WriteTechAreaData

    ''' <summary>
    ''' Writes SharedModelTechOptData to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The SharedModelTechOption to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteSharedModelTechOptData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument,
                                                      ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

        ' A shared option wraps a complete ModelTechnologyOption element, including its
        ' suboptions and baseline ID, and then adds ParentID after it.
        Dim sharedModelTechOptionElement As XmlNode = AddElement(under, "SharedModelTechnologyOption")
        errLog = WriteModelTechOptData(reader, into, sharedModelTechOptionElement, errLog)

        ' ParentID is read as a Guid and is written after the nested option data.
        AddElement(sharedModelTechOptionElement, "ParentID", reader.GetGuid("ParentID"))

        Return errLog
    End Function

    ''' <summary>
    ''' Writes ModelTechOptionData to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The ModelTechOption to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteModelTechOptData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument,
                                                      ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

        Dim modelTechOption As XmlNode = AddElement(under, "ModelTechnologyOption")
        ' Shared technology option data is written first, then the suboptions, then the
        ' baseline ID.
        errLog = WriteTechOptionData(reader, into, modelTechOption, errLog)

        Dim allModelTechSuboptions As IReadOnlyCollection(Of IInputArchiveNode) = reader.ChildrenOfType(GetType(ModelTechnologySuboption), False)
        For Each modelTechSuboption In allModelTechSuboptions
            ' Each suboption's entity type picks its writer, so the reader must also be an
            ' IArchiveNode.
            Dim suboptionType = CType(modelTechSuboption, IArchiveNode).EntityType
            ' Variant is tested before shared, so a type that passes both checks is written as
            ' a variant. Anything else falls to the plain model suboption writer.
            If IsA(suboptionType, GetType(ModelTechnologySuboptionVariant), False) Then
                WriteModelSuboptVariantData(modelTechSuboption, into, modelTechOption, errLog)
            ElseIf IsA(suboptionType, GetType(SharedModelTechnologySuboption), False) Then
                WriteSharedModelSuboptionData(modelTechSuboption, into, modelTechOption, errLog)
            Else
                WriteModelSuboptionData(modelTechSuboption, into, modelTechOption, errLog)
            End If
        Next

        ' The maintain-baseline ID is written after all suboptions.
        AddElement(modelTechOption, "MaintainBaselineSuboptID", reader.GetGuid("MaintainBaselineSuboptID"))

        Return errLog
    End Function

    ''' <summary>
    ''' Writes SharedModelSuboptionData to XMLDocument.
    ''' </summary>
    ''' <param name="reader">The SharedModelSuboptionData to be written.</param>
    ''' <param name="into">The XML document to write into.</param>
    ''' <param name="under">The XML node to write under.</param>
    ''' <param name="errLog">An optional error log to which error messages should be written.</param>
    ''' <returns>The error log to which error messages have been written, or Nothing if there are no error messages.</returns>
    Public Overridable Function WriteSharedModelSuboptionData(ByVal reader As IInputArchiveNode, ByVal into As XmlDocument,
                                              ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

        ' The shared suboption wraps the full model suboption data, then adds its ParentID.
        Dim sharedModelTechSuboption As XmlNode = AddElement(under, "SharedModelTechnologySuboption")
        errLog = WriteModelSuboptionData(reader, into, sharedModelTechSuboption, errLog)

        AddElement(sharedModelTechSuboption, "ParentID", reader.GetGuid("ParentID"))

        Return errLog
    End Function

#End Region 'TechOption

#End Region 'Write

End Class
