Imports Common.Serialization
Imports Common.Collections
Imports Common.Logging
Imports Common.Time
Imports Common.XML
Imports Common.Numerics
Imports Common.Probability
Imports Common.Mathematics
Imports Common
Imports Common.Analysis
Imports Common.Constraints
Imports Common.Values
Imports Common.Security.Encryption
Imports Common.Reflection
Imports Common.Text
Imports Common.IO
Imports System.IO

Imports System.Xml

Imports TMO.Test

Partial Public Class XMLSerializer
	Inherits Common.Serialization.XMLSerializer

#Region "Driver Specific Objects Reading"

#Region "Overview"

#End Region ' Overview

#Region "QuadQuadQuad Normalizer"

	''' <summary>
	''' Reads the data for a <see cref="QuadQuadQuadNormalizerData"/> 
	''' stored in the given XML node.
	''' </summary>
	''' <param name="reader">
	''' The XmlNode containing the data that needs
	''' to be deserialized stored in the writer.
	''' </param>
	''' <param name="writer">The IOutputArchiveNode into which this method will
	''' deserialize the date needed to create one of these objects.</param>
	''' <param name="errLog">(optional) The log to which to write any errors that occur
	''' during processing. If not supplied, the default log will be used.</param>
	''' <returns>The supplied error log.</returns>
	Public Overridable Function ReadQuadQuadQuadNormalizerData( _
		ByVal reader As XmlNode, _
		ByVal writer As IOutputArchiveNode, _
		Optional ByVal errLog As Log = Nothing) As Log

		' This must run before errLog is used below, because the caller may pass Nothing.
		ValidateLog(errLog)

		' Find the node that holds the data for the normalizer.
		Dim dataNode As XmlNode = FindNode( _
			reader, _
			"QuadQuadQuadNormalizer", _
			errLog, _
			LogCategories.Error)

		' If we didn't find the node, bail out.
		If (dataNode Is Nothing) Then
			Return errLog
		End If

		' The base Normalizer data is looked up as a child of the QuadQuadQuadNormalizer node.
		' It goes into the same writer before the pack dictionaries.
		ReadNormalizerData(dataNode, writer, errLog)

		' Find and read all of the TypePack nodes
		Dim typePackNode As IReadOnlyCollection(Of XmlNode) = _
			FindNodes(dataNode, "TypePack", Nothing, LogCategories.Error)
		' When no TypePack nodes exist, the loop does nothing and the writer still receives an
		' empty dictionary under "TypePacks".
		Dim typePacks As New Dictionary(Of Type, Dictionary(Of ResponseFunction.StiffnessLevel, _
			Dictionary(Of ResponseFunction.ValueBeyondObjective, QuadQuadQuadNormalizer.ParameterPack)))( _
				typePackNode.Count)
		For Each oneNode As XmlNode In typePackNode
			Dim typeAttr As XmlAttribute = FindAttribute(oneNode, "Type", errLog, _
				LogCategories.Error)
			If (typeAttr Is Nothing) Then Continue For
			' Passing False makes GetType return Nothing instead of throwing. The name must be
			' assembly-qualified unless the type lives in the calling assembly or mscorlib.
			Dim aType As Type = Type.GetType(typeAttr.Value, False)
			If (aType Is Nothing) Then
				errLog.AddEntry(LogCategories.Error, _
				 "Unable to interpret """ & typeAttr.Value & """ as a usable type in TMO.")
				Continue For
			End If

			' Dictionary.Add throws on a key already present, so two TypePack nodes naming the
			' same type stop the whole read with an exception instead of a log entry.
			typePacks.Add(aType, ReadQuadQuadQuadPackData(oneNode, errLog))
		Next

		' This is keyed by runtime Type, so consumers must resolve types the same way
		' Type.GetType did above.
		writer.AddObject("TypePacks", typePacks)

		' Find and read all of the RespFuncPack nodes
		Dim respFuncPackNode As IReadOnlyCollection(Of XmlNode) = _
		 FindNodes(dataNode, "RespFuncPack", Nothing, LogCategories.Error)
		Dim respFuncPacks As New Dictionary(Of Guid, Dictionary(Of ResponseFunction.StiffnessLevel, _
			Dictionary(Of ResponseFunction.ValueBeyondObjective, QuadQuadQuadNormalizer.ParameterPack)))( _
				typePackNode.Count)
		For Each oneNode As XmlNode In respFuncPackNode
			Dim idAttr As XmlAttribute = FindAttribute(oneNode, "ID", errLog, _
				LogCategories.Error)
			If (idAttr Is Nothing) Then Continue For
			Dim id As Guid = ParseGuid(idAttr.Value, "ID of RespFuncPack", errLog, _
				LogCategories.Error)
			' Guid.Empty is taken as the failed-parse result, and such packs are skipped.
			If (id = Guid.Empty) Then Continue For

			' If we get here, we know that we found an id for the parameter pack.
			respFuncPacks.Add(id, ReadQuadQuadQuadPackData(oneNode, errLog))
		Next

		' As with TypePacks, zero RespFuncPack nodes still store an empty dictionary.
		writer.AddObject("RespFuncPacks", respFuncPacks)

		Return errLog
	End Function

	''' <summary>
	''' Reads the data for a <see cref="QuadQuadQuadNormalizer.ParameterPack"/>
	''' from the given node.
	''' </summary>
	''' <param name="reader">
	''' The XmlNode containing the data that needs
	''' to be deserialized stored in the writer.
	''' </param>
	''' <param name="errLog">The log to which to write any errors that occur
	''' during processing. If not supplied, the default log will be used.</param>
	''' <returns>The read data for the parameter pack.</returns>
	Public Overridable Function ReadQuadQuadQuadPackData( _
	 ByVal reader As XmlNode, _
	 Optional ByVal errLog As Log = Nothing) As Dictionary(Of ResponseFunction.StiffnessLevel, _
		Dictionary(Of ResponseFunction.ValueBeyondObjective, QuadQuadQuadNormalizer.ParameterPack))

		' Read in all of the data.
		Dim limStiffNodes As IReadOnlyCollection(Of XmlNode) = _
		 FindNodes(reader, "LimitStiffness", errLog, LogCategories.Error)
		Dim results As New Dictionary(Of ResponseFunction.StiffnessLevel, Dictionary(Of ResponseFunction.ValueBeyondObjective, _
			QuadQuadQuadNormalizer.ParameterPack))(limStiffNodes.Count)
		For Each oneNode As XmlNode In limStiffNodes

			Dim valAttr As XmlAttribute = FindAttribute(oneNode, "Value", errLog, _
				LogCategories.Error)
			If (valAttr Is Nothing) Then Continue For
			' The parsed level is used as returned. No failure value is checked here, unlike
			' the A to G fields below.
			Dim valueAtt As ResponseFunction.StiffnessLevel = ParseEnum(Of ResponseFunction.StiffnessLevel)( _
			 valAttr.Value, "Value of LimitStiffness", errLog, LogCategories.Error)
			Dim pps As IReadOnlyCollection(Of XmlNode) = _
				FindNodes(oneNode, "ParameterPack", errLog, LogCategories.Error)
			Dim packs As New Dictionary(Of ResponseFunction.ValueBeyondObjective, _
				QuadQuadQuadNormalizer.ParameterPack)(pps.Count)

			For Each ppn As XmlNode In pps

				Dim vbaAttr As XmlAttribute = FindAttribute(ppn, "ValueBeyondObjective", errLog, _
				 LogCategories.Error)
				If (vbaAttr Is Nothing) Then Continue For
				Dim vbaVal As ResponseFunction.ValueBeyondObjective = ParseEnum(Of ResponseFunction.ValueBeyondObjective)( _
				 vbaAttr.Value, "ValueBeyondObjective of ParameterPack", errLog, _
				 LogCategories.Error)
				Dim aNode As XmlNode = _
				FindNode(ppn, "A", errLog, LogCategories.Error)
				If (aNode Is Nothing) Then Continue For
				Dim aVal As Double = _
				 ParseDouble(aNode.InnerText, "A of ParameterPack", errLog, LogCategories.Error)
				' Double.MinValue is taken as the failed-parse result. If any of A, B, C or G
				' is missing or unreadable, the whole pack is dropped, not just that field. A
				' stored value of exactly Double.MinValue is dropped the same way.
				If (aVal = Double.MinValue) Then Continue For

				Dim bNode As XmlNode = FindNode(ppn, "B", errLog, LogCategories.Error)
				If (bNode Is Nothing) Then Continue For

				Dim bVal As Double = _
				 ParseDouble(bNode.InnerText, "B of ParameterPack", errLog, LogCategories.Error)
				If (bVal = Double.MinValue) Then Continue For

				Dim cNode As XmlNode = FindNode(ppn, "C", errLog, LogCategories.Error)
				If (cNode Is Nothing) Then Continue For

				Dim cVal As Double = _
				 ParseDouble(cNode.InnerText, "C of ParameterPack", errLog, LogCategories.Error)
				If (cVal = Double.MinValue) Then Continue For

				Dim gNode As XmlNode = FindNode(ppn, "G", errLog, LogCategories.Error)
				If (gNode Is Nothing) Then Continue For

				Dim gVal As Double = _
				 ParseDouble(gNode.InnerText, "G of ParameterPack", errLog, LogCategories.Error)
				If (gVal = Double.MinValue) Then Continue For
				' Dictionary.Add throws if one LimitStiffness holds two ParameterPack nodes
				' with the same ValueBeyondObjective.
				packs.Add(vbaVal, _
				 New QuadQuadQuadNormalizer.ParameterPack(aVal, bVal, cVal, gVal))
			Next
			' An entry is added even when no ParameterPack child was usable, so a level can
			' map to an empty dictionary. A repeated LimitStiffness Value makes Add throw.
			results.Add(valueAtt, packs)
		Next

		Return results
	End Function

	''' <summary>
	''' Reads the data for a <see cref="NormalizerData"/> stored in the given XML node.
	''' </summary>
	''' <param name="reader">
	''' The XmlNode containing the data that needs
	''' to be deserialized stored in the writer.
	''' </param>
	''' <param name="writer">The IOutputArchiveNode into which this method will
	''' deserialize the date needed to create one of these objects.</param>
	''' <param name="errLog">(optional) The log to which to write any errors that occur
	''' during processing. If not supplied, the default log will be used.</param>
	''' <returns>The supplied error log.</returns>
	Public Overridable Function ReadNormalizerData( _
		ByVal reader As XmlNode, _
		ByVal writer As IOutputArchiveNode, _
		Optional ByVal errLog As Log = Nothing) As Log

		' This must run before errLog is passed to FindNode, because the caller may pass
		' Nothing.
		ValidateLog(errLog)

		' Find the node that holds the data for the normalizer.
		Dim dataNode As XmlNode = FindNode( _
			reader, _
			"Normalizer", _
			errLog, _
			LogCategories.Error)

		' If we didn't find the node, bail out.
		If (dataNode Is Nothing) Then
			Return errLog
		End If

		Return ReadEntityData(dataNode, writer, errLog)
	End Function

#End Region

#Region "Near OptimumPointAnalyzer Overrides"

	Protected Shared Function ReadTimeAccumulation( _
	 ByVal from As XmlNode, _
	 ByVal elemTag As String, _
	 ByVal errLog As Log, _
	 Optional ByVal notFoundCat As LogCategories = LogCategories.Error, _
	 Optional ByVal attrMissingCat As LogCategories = LogCategories.Error) As TimeAccumulation

		' Find the node that holds the data for the property.
		Dim elemNode As XmlNode = _
			FindNode(from, elemTag, errLog, notFoundCat)
		' With no element, the result is Nothing rather than a default TimeAccumulation.
		' Callers must handle Nothing.
		If (elemNode Is Nothing) Then Return Nothing

		' Now read the data for the Default properties.
		Dim result As New TimeAccumulation

		' Read the Value Attribute
		Dim value As Double = result.InPrimaryUnits
		Dim valueAttr As XmlAttribute = _
			FindAttribute(elemNode, "Value", errLog, attrMissingCat)
		If (valueAttr IsNot Nothing) Then
			value = ParseDouble(valueAttr.Value, _
				"attribute """ & "Value" & """ of node """ & elemTag & """ of """ & _
				from.Name, errLog, attrMissingCat)
		End If

		Dim units As TimeAccumulation.Units = result.PrimaryUnits
		Dim unitsAttr As XmlAttribute = _
			FindAttribute(elemNode, "Units", errLog, attrMissingCat)
		If (unitsAttr IsNot Nothing) Then
			units = ParseEnum(Of TimeAccumulation.Units)(unitsAttr.Value, _
				"attribute """ & "Units" & """ of node """ & elemTag & """ of """ & from.Name, _
				errLog, attrMissingCat)
		End If

		Return New TimeAccumulation(value, units)
	End Function

	Protected Shared Function ReadTimeAccumulation( _
	 ByVal from As XmlNode, _
	 ByVal elemTag As String, _
	 ByVal errLog As Log, _
	 ByVal notFoundCat As LogCategories, _
	 ByVal attrMissingCat As LogCategories, _
	 ByVal defAccum As TimeAccumulation) As TimeAccumulation

		' Find the node that holds the data for the property.
		Dim elemNode As XmlNode = _
			FindNode(from, elemTag, errLog, notFoundCat, defAccum)
		' The caller's default instance itself is returned, not a new one, so the result may
		' share identity with defAccum.
		If (elemNode Is Nothing) Then Return defAccum

		' Now read the data for the Default properties.
		Dim value As Double = defAccum.InPrimaryUnits
		Dim valueAttr As XmlAttribute = FindAttribute(elemNode, "Value", errLog, attrMissingCat, value)
		If (valueAttr IsNot Nothing) Then
			value = ParseDouble(valueAttr.Value, _
				"attribute """ & "Value" & """ of node """ & elemTag & """ of """ & _
				from.Name, errLog, attrMissingCat, value)
		End If

		' Find prefered units if they exist, otherwise use self units
		Dim units As TimeAccumulation.Units = defAccum.PrimaryUnits
		Dim unitAttr As XmlAttribute = _
		 FindAttribute(elemNode, "Units", errLog, attrMissingCat, units)
		If (unitAttr IsNot Nothing) Then
			units = ParseEnum(Of TimeAccumulation.Units)(unitAttr.Value, _
				"attribute """ & "Units" & """ of node """ & elemTag & """ of """ & from.Name, _
			 errLog, attrMissingCat, defAccum.PrimaryUnits)
		End If

		' A new instance is built from the parsed or default value and units. A missing Value
		' or Units attribute therefore keeps the corresponding part of defAccum.
		Return New TimeAccumulation(value, units)
	End Function

	Protected Shared Function ReadFailureRate( _
	 ByVal from As XmlNode, _
	 ByVal elemTag As String, _
	 ByVal errLog As Log, _
	 Optional ByVal notFoundCat As LogCategories = LogCategories.Error, _
	 Optional ByVal attrMissingCat As LogCategories = LogCategories.Error) As FailureRate

		' Find the node that holds the data for the property.
		Dim elemNode As XmlNode = _
			FindNode(from, elemTag, errLog, notFoundCat)
		' With no element, the result is Nothing. Callers must handle Nothing.
		If (elemNode Is Nothing) Then Return Nothing

		' Now read the data for the Default properties.
		Dim result As New FailureRate

		' Read the Value Attribute
		Dim value As Double = result.Rate
		' The Rate and Units attribute lookups log under notFoundCat here, while parse
		' failures log under attrMissingCat.
		Dim valueAttr As XmlAttribute = FindAttribute(elemNode, "Rate", errLog, notFoundCat)
		If (valueAttr IsNot Nothing) Then
			value = ParseDouble(valueAttr.Value, _
			   "attribute """ & "Rate" & """ of node """ & elemTag & """ of """ & _
			  from.Name, errLog, attrMissingCat, value)
		End If

		Dim units As FailureRate.UnitsEnum = result.Units
		Dim unitAttr As XmlAttribute = _
			FindAttribute(elemNode, "Units", errLog, notFoundCat)
		If (unitAttr IsNot Nothing) Then
			units = ParseEnum(Of FailureRate.UnitsEnum)(unitAttr.Value, _
				"attribute """ & "Units" & """ of node """ & elemTag & """ of """ & from.Name, _
				errLog, attrMissingCat)
		End If

		Return New FailureRate(value, units)
	End Function

	Protected Shared Function ReadFailureRate( _
	 ByVal from As XmlNode, _
	 ByVal elemTag As String, _
	 ByVal errLog As Log, _
	 ByVal notFoundCat As LogCategories, _
	 ByVal attrMissingCat As LogCategories, _
	 ByVal defFR As FailureRate) As FailureRate

		' Find the node that holds the data for the property.
		Dim elemNode As XmlNode = _
			FindNode(from, elemTag, errLog, notFoundCat)
		' The caller's default instance itself is returned when the element is absent.
		If (elemNode Is Nothing) Then Return defFR

		' Now read the data for the Default properties.
		Dim value As Double = defFR.Rate
		Dim valueAttr As XmlAttribute = FindAttribute(elemNode, "Rate", errLog, attrMissingCat, value)
		If (valueAttr IsNot Nothing) Then
			value = ParseDouble(valueAttr.Value, _
				"attribute """ & "Value" & """ of node """ & elemTag & """ of """ & _
				from.Name, errLog, attrMissingCat, value)
		End If

		Dim units As FailureRate.UnitsEnum = defFR.Units
		Dim unitAttr As XmlAttribute = _
		 FindAttribute(elemNode, "Units", errLog, attrMissingCat, units)
		If (unitAttr IsNot Nothing) Then
			units = ParseEnum(Of FailureRate.UnitsEnum)(unitAttr.Value, _
				"attribute """ & "Units" & """ of node """ & elemTag & """ of """ & from.Name, _
				errLog, attrMissingCat, defFR.Units)
		End If

		' A missing Rate or Units attribute keeps the corresponding part of defFR.
		Return New FailureRate(value, units)
	End Function

#End Region

#Region "Solver"

	''' <summary>
	''' A helper function that reads the output from the driver into the given XmlNode.
	''' </summary>
	''' <param name="from">The archive containing the data that needs
	''' to be serialized to XML.</param>
	''' <param name="into">The XmlDocument into which this method will
	''' write the data needed to reconstitute one of these objects.</param>
	''' <param name="under">The XmlNode into which the data will actually be written</param>
	''' <param name="errLog">(optional) The log to which to write any errors that occur
	''' during processing. If not supplied, the default log will be used.</param>
	''' <returns>The supplied error log.</returns>
	Public Overridable Function WriteDriverOutputData( _
	  ByVal from As Common.Serialization.Archive, _
	  ByVal into As XmlDocument, _
	  ByVal under As XmlNode, _
	  Optional ByVal errLog As Log = Nothing) As Log

		' Find the driver node and validate the structure of the file.
		Dim driverNode As ArchiveNodeImpl = GetDriverNode(from)

		' Get the node once for use many times.
		Dim driverXmlNode As XmlNode = AddElement(under, "Driver")

		' The returned log is kept so that later calls write to the same log object, even when
		' the caller passed Nothing.
		errLog = WriteEntityData(driverNode, into, driverXmlNode, errLog)

		' Write each run info
		For Each runInfo As IInputArchiveNode In driverNode.ChildrenOfType(GetType(SolverRunInfo), False)
			' Each run info writes its own SolverRunInfo element under the shared Driver
			' element. Errors go to errLog, and the return value is not needed.
			WriteSolverRunInfoData(runInfo, into, driverXmlNode, errLog)
		Next

		Return errLog
	End Function

	''' <summary>
	''' A helper function that reads the output from the solver into the given XmlNode.
	''' </summary>
	''' <param name="reader">The archive containing the data that needs
	''' to be serialized to XML.</param>
	''' <param name="into">The XmlDocument into which this method will
	''' write the data needed to reconstitute one of these objects.</param>
	''' <param name="under">The XmlNode into which the data will actually be written</param>
	''' <param name="errLog">(optional) The log to which to write any errors that occur
	''' during processing. If not supplied, the default log will be used.</param>
	''' <returns>The supplied error log.</returns>
	Public Overridable Function WriteSolverRunInfoData( _
		ByVal reader As IInputArchiveNode, _
	  ByVal into As XmlDocument, _
	  ByVal under As XmlNode, _
	  Optional ByVal errLog As Log = Nothing) As Log

		ValidateLog(errLog)

		' Find the node that holds the data for the solver.
		Dim driverInfoNode As XmlNode = AddElement(under, "SolverRunInfo")

		' GUID is an attribute, while StringID is a child element written ahead of the SoS,
		' solver and log.
		AddAttribute(driverInfoNode, "GUID", reader.GetGuid("GUID"))
		AddElement(driverInfoNode, "StringID", reader.GetString("StringID"))

		' First get all of the children of the SystemOfSystems's that are stored in the archive and
		' write them.
		Dim childCollection As IReadOnlyCollection(Of IInputArchiveNode) _
		  = reader.ChildrenOfType(GetType(SystemOfSystems), True)
		' Returning here leaves the SolverRunInfo element with only its GUID and StringID. The
		' solver and the log are not written.
		If childCollection.Count = 0 Then
			errLog.AddEntry(LogCategories.Error, "There must be exactly one system of systems " & _
							"in a solver run info node.  There are none.")
			Return errLog
		End If

		If childCollection.Count > 1 Then
			errLog.AddEntry(LogCategories.Warning, "There must be exactly one system of systems " & _
				"in a solver run info node.  Saving only the first listed SoS.")
		End If

		' Get and write the SoS.
		Dim primarySos As IInputArchiveNode = First(childCollection)
		WriteSOSData(primarySos, into, driverInfoNode, errLog)

		' Write the solver into the solver tag.
		childCollection = reader.ChildrenOfType(GetType(SolverInterface), False)
		' Returning here leaves the SoS written but no solver and no log.
		If childCollection.Count = 0 Then
			errLog.AddEntry(LogCategories.Error, "There must be exactly one solver interface " & _
							"node in a solver run info node.  There are none.")
			Return errLog
		End If

		If childCollection.Count > 1 Then
			errLog.AddEntry(LogCategories.Warning, "There must be exactly one solver interface " & _
				"node in a solver run info node.  Saving only the first listed solver.")
		End If

		' If we get here, there is something in the archive, so write it.
		Dim primarySolver As IInputArchiveNode = First(childCollection)
		WriteSolverData(primarySolver, into, driverInfoNode, errLog)

		' Write the log into the log tag.
		Dim solverLog As Log = CType(reader.GetObject("ErrorLog"), Log)
		WriteLogData(solverLog, into, driverInfoNode, errLog)

		Return errLog
	End Function

	''' <summary>
	''' A helper function that mimics the newer serialization for the log class.
	''' </summary>
	''' <param name="l">The log </param>
	''' <param name="into">The XmlDocument into which this method will
	''' write the data needed to reconstitute one of these objects.</param>
	''' <param name="under">The XmlNode into which the data will actually be written</param>
	''' <param name="errLog">(optional) The log to which to write any errors that occur
	''' during processing. If not supplied, the default log will be used.</param>
	''' <returns>The supplied error log.</returns>
	Public Overridable Function WriteLogData(ByVal l As Log, ByVal into As XmlDocument, ByVal under As XmlNode, _
		Optional ByVal errLog As Log = Nothing) As Log

		ValidateLog(errLog)

		' Find the node that holds the data for the solver.
		Dim logNode As XmlNode = AddElement(under, "Log")

		' now, write every single log entry
		For Each entry As LogEntry In l

			' Get the log entry.
			Dim entryTag As XmlNode = AddElement(logNode, "LogEntry")
			AddAttribute(entryTag, "Category", entry.Category)
			AddElement(entryTag, "Message", entry.Message)
			AddElement(entryTag, "Tag", entry.Tag)
			AddElement(entryTag, "UserData", entry.UserData)
		Next

		' These go inside the Log element and come after it has been created. The element
		' order within Log is DefLoggingLevel, then UserData.
		AddElement(logNode, "DefLoggingLevel", l.DefaultLoggingLevel)
		AddElement(logNode, "UserData", l.UserData)

		' Return the log written to.
		Return errLog

	End Function

	''' <summary>
	''' A helper function that writes the input into the given XmlNode.
	''' </summary>
	''' <param name="from">The archive containing the data that needs
	''' to be serialized to XML.</param>
	''' <param name="into">The XmlDocument into which this method will
	''' write the data needed to reconstitute one of these objects.</param>
	''' <param name="under">The XmlNode into which the data will actually be written</param>
	''' <param name="errLog">(optional) The log to which to write any errors that occur
	''' during processing. If not supplied, the default log will be used.</param>
	''' <returns>The supplied error log.</returns>
	Public Overridable Function WriteDriverInputData( _
	  ByVal from As Common.Serialization.Archive, _
	  ByVal into As XmlDocument, _
	  ByVal under As XmlNode, _
	  Optional ByVal errLog As Log = Nothing) As Log

		' Find the driver node and validate the structure of the file.
		Dim driverNode As ArchiveNodeImpl = GetDriverNode(from)

		' Get the node once for use many times.
		Dim driverXmlNode As XmlNode = AddElement(under, "Driver")

		' The returned log is kept so the SoS and solver writers below share it with the
		' entity data.
		errLog = WriteEntityData(driverNode, into, driverXmlNode, errLog)

		' From this point on we need to do things in a specific order, but this method allows the
		' archive to have out of order data.  We ensure the proper order concerns here.

		' First get all of the children of the SystemOfSystems's that are stored in the archive and
		' write them.
		Dim childCollection As IReadOnlyCollection(Of IInputArchiveNode) = _
		  driverNode.ChildrenOfType(GetType(SystemOfSystems), True)
		' This also fires when there are no SoS nodes. In that case the error below follows
		' the warning.
		If (childCollection.Count <> 1) Then
			errLog.AddEntry(LogCategories.Warning, "There must be exactly one System of Systems " & _
				"in the application.  Saving only the first listed System of Systems.")
		End If

		' OK, we know that there is at least one SoS.  Write the first listed.
		Dim primarySoS As IInputArchiveNode = First(childCollection)
		' First yields Nothing for an empty collection, which is what this check relies on.
		If primarySoS Is Nothing Then
			errLog.AddEntry(LogCategories.Error, "Unable to find primary system of systems " & _
			 "node in the supplied application archive node. Cannot load data.")
			Return errLog
		End If
		' The SoS is written before the solver regardless of the order of the archive's
		' children. The element order under Driver follows this sequence.
		WriteSOSData(primarySoS, into, driverXmlNode, errLog)

		' Write the solver into the solver tag.
		childCollection = driverNode.ChildrenOfType(GetType(SolverInterface), False)
		' A solver is optional here. Zero solvers is accepted silently, unlike in
		' WriteSolverRunInfoData.
		If childCollection.Count > 1 Then
			errLog.AddEntry(LogCategories.Warning, "There must be no more than one Solver " & _
			 "in the application. Saving only the first listed Solver.")
		End If

		' If we get here, there is a solver in the archive, so write it.
		Dim primarySolver As IInputArchiveNode = First(childCollection)
		If (primarySolver Is Nothing) = False Then WriteSolverData(primarySolver, into, driverXmlNode, errLog)

		Return errLog
	End Function

	''' <summary>
	''' A helper function that reads the data for a <see cref="SOSOSSolver"/> 
	''' from the given archive and writes it into the supplied XmlNode.
	''' </summary>
	''' <param name="reader">The archive containing the data that needs
	''' to be serialized to XML.</param>
	''' <param name="into">The XmlDocument into which this method will
	''' write the data needed to reconstitute one of these objects.</param>
	''' <param name="under">The XmlNode into which the data will actually be written</param>
	''' <param name="errLog">(optional) The log to which to write any errors that occur
	''' during processing. If not supplied, the default log will be used.</param>
	''' <returns>The supplied error log.</returns>
	Public Overridable Function WriteSolverData( _
	  ByVal reader As IInputArchiveNode, _
	  ByVal into As XmlDocument, _
	  ByVal under As XmlNode, _
	  Optional ByVal errLog As Log = Nothing) As Log

		ValidateLog(errLog)

		' Find the node that holds the data for the solver.
		Dim solverNode As XmlNode = AddElement(under, "SolverInterface")

		' The first matching branch wins, so if one of these types derives from another, the
		' more derived type must be tested first. An entity type matching none of them leaves
		' an empty SolverInterface element with no Type attribute and no log entry.
		If Reflection.UtilFuncs.IsA(reader.EntityType, GetType(JEGAMOModelOnlyOptimizer), False) Then

			' The written Type string differs from the class name. Readers key on this exact
			' text, so it must not be changed to match the class.
			AddAttribute(solverNode, "Type", "JEGAMOModelOptimizer")
			WriteJEGAMOModelOnlyOptimizerData(reader, into, solverNode, errLog)

		ElseIf Reflection.UtilFuncs.IsA(reader.EntityType, GetType(JEGASOModelOnlyOptimizer), False) Then

			AddAttribute(solverNode, "Type", "JEGASOModelOptimizer")
			WriteJEGASOModelOnlyOptimizerData(reader, into, solverNode, errLog)

		ElseIf Reflection.UtilFuncs.IsA(reader.EntityType, GetType(SOLLENIXFlatSOSOSOptimizer), False) Then

			AddAttribute(solverNode, "Type", "SOLLENIXFlatSOSOSOptimizer")
			WriteSOLLENIXFlatSOSOptimizerData(reader, into, solverNode, errLog)

		ElseIf Reflection.UtilFuncs.IsA(reader.EntityType, GetType(SOLLENIXFlatMOSOSOptimizer), False) Then

			AddAttribute(solverNode, "Type", "SOLLENIXFlatMOSOSOptimizer")
			WriteSOLLENIXFlatMOSOptimizerData(reader, into, solverNode, errLog)

		ElseIf Reflection.UtilFuncs.IsA(reader.EntityType, GetType(SteepestDescentModelOptimizer), False) Then

			AddAttribute(solverNode, "Type", "SteepestDescentModelOptimizer")
			WriteSteepestDescentModelOptimizerData(reader, into, solverNode, errLog)

		ElseIf Reflection.UtilFuncs.IsA(reader.EntityType, GetType(StackelbergEnumerativeModelSolver), False) Then

			AddAttribute(solverNode, "Type", "StackelbergEnumerativeModelSolver")
			WriteStackelbergEnumerativeModelSolverData(reader, into, solverNode, errLog)

		ElseIf Reflection.UtilFuncs.IsA(reader.EntityType, GetType(StackelbergEnumerativeSOSSolver), False) Then

			AddAttribute(solverNode, "Type", "StackelbergEnumerativeSOSSolver")
			WriteStackelbergEnumerativeSOSSolverData(reader, into, solverNode, errLog)

		ElseIf Reflection.UtilFuncs.IsA(reader.EntityType, GetType(ManualModelSolver), False) Then

			AddAttribute(solverNode, "Type", "ManualModelSolver")
			WriteManualModelOptimizerData(reader, into, solverNode, errLog)

		End If

		Return errLog
	End Function

	Public Overridable Function WriteJEGAMOModelOnlyOptimizerData(ByVal reader As IInputArchiveNode, _
		ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

		' The output is exactly that of the JEGAMOModelOptimizer writer, with no extra wrapper
		' element. Only the Type attribute set by WriteSolverData tells the two apart.
		Return WriteJEGAMOModelOptimizerData(reader, into, under, errLog)

	End Function

	Public Overridable Function WriteSOLLENIXFlatMOSOptimizerData(ByVal reader As IInputArchiveNode, _
			ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

		' The flat MOSOS variant writes the same content as the SOLLENIX MOSOS writer.
		Return WriteJEGAMOSOSOptimizerData(reader, into, under, errLog)

	End Function

	Public Overridable Function WriteSOLLENIXFlatSOSOptimizerData(ByVal reader As IInputArchiveNode, _
		 ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

		' The flat SOSOS variant writes the same content as the SOLLENIX SOSOS writer.
		Return WriteJEGASOSOSOptimizerData(reader, into, under, errLog)

	End Function

	Public Overridable Function WriteManualModelOptimizerData(ByVal reader As IInputArchiveNode, _
		 ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

		' Find the node that holds the data for the solver.
		Dim solverNode As XmlNode = AddElement(under, "ManualModelSolver")

		' ModelID is written before the shared solver interface data, so it comes first inside
		' ManualModelSolver.
		AddElement(solverNode, "ModelID", reader.GetGuid("ModelID"))

		errLog = WriteSolverInterfaceData(reader, into, solverNode, errLog)

		Return errLog
	End Function

	Public Overridable Function WriteSteepestDescentModelOptimizerData(ByVal reader As IInputArchiveNode, _
		 ByVal into As XmlDocument, ByVal under As XmlNode, Optional ByVal errLog As Log = Nothing) As Log

		' Find the node that holds the data for the solver.
		Dim solverNode As XmlNode = AddElement(under, "SteepestDescentModelOptimizer")

		' ModelID comes before the nested SteepestDescentOptimizer element.
		AddElement(solverNode, "ModelID", reader.GetGuid("ModelID"))

		errLog = WriteSteepestDescentOptimizerData(reader, into, solverNode, errLog)

		Return errLog
	End Function

	Public Overridable Function WriteSteepestDescentOptimizerData( _
	  ByVal reader As IInputArchiveNode, _
	  ByVal into As XmlDocument, _
	  ByVal under As XmlNode, _
	  Optional ByVal errLog As Log = Nothing) As Log

		' Find the node that holds the data for the solver.
		Dim solverNode As XmlNode = AddElement(under, "SteepestDescentOptimizer")

		errLog = WriteSolverInterfaceData(reader, into, solverNode, errLog)

		' the inner child solver is no longer allowed.  It was never written out.
		' We may not load very early archives with these settings, but we
		' won't bother.  They will run with the default BlockedSOLLENIXOptimizer.

		Return errLog
	End Function

	Public Overridable Function WriteStackelbergEnumerativeSOSSolverData( _
				 ByVal reader As IInputArchiveNode, _
				 ByVal into As XmlDocument, _
				 ByVal under As XmlNode, _
				 Optional ByVal errLog As Log = Nothing) As Log

		' Find the node that holds the data for the solver.
		Dim solverNode As XmlNode = AddElement(under, "StackelbergEnumerativeSOSSolver")

		errLog = WriteStackelbergEnumerativeSolverData(reader, into, solverNode, errLog)

		Return errLog
	End Function

	Public Overridable Function WriteStackelbergEnumerativeModelSolverData( _
		 ByVal reader As IInputArchiveNode, _
		 ByVal into As XmlDocument, _
		 ByVal under As XmlNode, _
		 Optional ByVal errLog As Log = Nothing) As Log

		' Find the node that holds the data for the solver.
		Dim solverNode As XmlNode = AddElement(under, "StackelbergEnumerativeModelSolver")

		' ModelID comes before the shared Stackelberg solver data. The SOS variant writes no
		' ModelID.
		AddElement(solverNode, "ModelID", reader.GetGuid("ModelID"))

		errLog = WriteStackelbergEnumerativeSolverData(reader, into, solverNode, errLog)

		Return errLog
	End Function

#End Region ' Solver

#End Region

End Class
