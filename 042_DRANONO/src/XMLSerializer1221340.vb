Imports Common.Collections
Imports Common.IdentifiedObjects
Imports Common.Logging
Imports Common.Serialization
Imports Common.XML


''' <summary>
''' A version of <see cref="XMLSerializer"/> that can read and write the driver output data,
''' including the result view manager that a driver may store.
''' </summary>
Public Class XMLSerializer1221340
  Inherits XMLSerializer1218500

  ''' <summary>
  ''' Creates an instance that can only write data (and cannot read it)
  ''' due to insufficient information
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates an instance that can read/write data
  ''' </summary>
  ''' <param name="fileName">Name of the file we will read from or write to</param>
  Public Sub New(fileName As String)
    MyBase.New(fileName)
  End Sub

#Region " Overridden Read and Write methods "

#Region " Driver output data "

  ''' <summary>
  ''' Driver entity data is written first because the read side reads entity data before looking
  ''' for run or view manager elements.
  ''' </summary>
  Public Overrides Function WriteDriverOutputData(from As Archive, into As Xml.XmlDocument, under As Xml.XmlNode,
                                         Optional errLog As Log = Nothing) As Log
    Dim driverNd As ArchiveNodeImpl = XMLSerializer.GetDriverNode(from)
    ' We add a child node Driver.  It will correspond to the Driver object
    ' from which the output archive was serializd.
    Dim driverOutputNd As Xml.XmlNode = under.AddElement("Driver")

    ' Write the information for the solver run information that the Driver stores.
    ' (There may be more than one!)
    errLog = WriteEntityData(driverNd, into, driverOutputNd, errLog)

    Dim solverRunsData As IReadOnlyCollection(Of IInputArchiveNode) =
            driverNd.ChildrenOfType(GetType(SolverRunInfo), False)
    For Each solverRunData As IInputArchiveNode In solverRunsData
      ' Each run becomes its own SolverRunInfo element, which the read side turns back into one
      ' archive child per element.
      errLog = WriteSolverRunInfoData(solverRunData, into, driverOutputNd, errLog)
    Next

    ' Write the result view manager.
    ' NOTE: A Driver is NOT required to serialized this object, but if it has it,
    ' we DO expect there to be only one.
    For Each resultViewMgrData As IInputArchiveNode In
        driverNd.ChildrenOfType(GetType(ResultViewManager), False)

      ' If more than one view manager is stored, each is written as a separate element and the
      ' read side restores each one.
      errLog = WriteResultViewManagerData(resultViewMgrData, into, driverOutputNd, errLog)
    Next

    Return errLog

  End Function

  Public Overridable Function WriteResultViewManagerData(reader As IInputArchiveNode, into As Xml.XmlDocument, under As Xml.XmlNode,
                                         Optional errLog As Log = Nothing) As Log
    ' The result view manager should be written with the element name ResultViewManager
    Dim rvmNd As Xml.XmlNode = under.AddElement("ResultViewManager")
    ' Write the entity information of the result view manager
    errLog = WriteEntityData(reader, into, rvmNd, errLog)

    ' Write the information regarding the runs which the driver is managing
    Dim solverRunInfos As IReadOnlyCollection(Of Guid) =
              DirectCast(reader.GetObject("SolverRunInfos"), IReadOnlyCollection(Of Guid))

    ' With no managed runs this is an empty element, and reading it gives an empty list.
    Dim solverRunsNd As Xml.XmlNode = rvmNd.AddElement("SolverRunInfos")
    For Each solverRunInfo As Guid In solverRunInfos
      ' Guid.ToString() gives the hyphenated 36-character form, such as 8-4-4-4-12 hex digits,
      ' which ParseGuid reads back.
      solverRunsNd.AddElement(Of String)("ID", solverRunInfo.ToString())
    Next solverRunInfo

    Return errLog

  End Function
#End Region

#Region " Read "

  Public Overrides Function ReadDriverOutputData(reader As Xml.XmlNode, writer As IOutputArchiveNode,
                                        Optional errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    ' A missing Driver element is logged as a run error rather than a format error.
    Dim driverOutputNd As Xml.XmlNode = reader.FindNode("Driver", errLog, LogCategories.Error)


    ' This not being found means something failed prior to the output file
    ' being written, but the error information should have been logged prior.
    If driverOutputNd Is Nothing Then Return errLog

    ' The drivers output zip is expected to start with entity data
    ReadEntityData(driverOutputNd, writer, errLog)

    'Read each solver run and save its data to the output archive
    Dim solverRunInfoNodes As IReadOnlyCollection(Of Xml.XmlNode) =
          driverOutputNd.FindNodes("SolverRunInfo", errLog, LogCategories.Error)
    ' Reading continues after this entry so that a view manager can still be loaded.
    If solverRunInfoNodes.Count = 0 Then
      errLog.AddEntry(LogCategories.Error, "No run records were found.  No data will be loaded.", Nothing)
    End If

    For Each solverRunInfoNode As Xml.XmlNode In solverRunInfoNodes
      Dim solverRunIANd As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(SolverRunInfo), "SolverRunInfo")
      ReadSolverRunInfoData(solverRunInfoNode, solverRunIANd, errLog)
    Next

    'Read the result view manager if it exists
    Dim resultViewMgrNodes As IReadOnlyCollection(Of Xml.XmlNode) =
          driverOutputNd.FindNodes("ResultViewManager", errLog, LogCategories.Error)

    For Each rvmNd As Xml.XmlNode In resultViewMgrNodes
      Dim resultViewMgrIANd As IOutputArchiveNode = writer.AddEmptyChildNode(GetType(ResultViewManager), "ResultViewManager")
      ReadResultViewManagerData(rvmNd, resultViewMgrIANd, errLog)
    Next

    Return errLog

  End Function

  Public Overridable Function ReadResultViewManagerData(rvmNode As Xml.XmlNode, writer As IOutputArchiveNode,
                                              Optional errLog As Log = Nothing) As Log

    ' The result view manager is read from the element name ResultViewManager
    ' Read the entity information of the result view manager
    ReadEntityData(rvmNode, writer, errLog)

    ' Read the information regarding the runs which the driver is managing
    Dim solverRunsNode As Xml.XmlNode =
        rvmNode.FindNode("SolverRunInfos", errLog, LogCategories.Error)
    ' Without this element no "SolverRunInfos" object is added to the archive node.
    If solverRunsNode Is Nothing Then Return ValidateLog(errLog)

    ' No log is passed, so having no ID elements is not reported; zero managed runs is valid.
    Dim runInfoNodes As IReadOnlyCollection(Of Xml.XmlNode) = solverRunsNode.FindNodes("ID", Nothing, 0)
    Dim solverRunInfos As New List(Of Guid)(runInfoNodes.Count)
    For Each solverRunInfoNode As Xml.XmlNode In runInfoNodes
      Dim solverRunInfoGuidStr As String = solverRunInfoNode.InnerText
      Dim solverRunInfoGuid As Guid =
          ParseGuid(solverRunInfoGuidStr, "ID of solver run information", errLog, LogCategories.Error)
      ' IDs are added in document order, so the write order of the runs is kept.
      solverRunInfos.Add(solverRunInfoGuid)
    Next
    ' A List(Of Guid) satisfies the DirectCast to IReadOnlyCollection(Of Guid) done when this is
    ' written again.
    writer.AddObject("SolverRunInfos", solverRunInfos)

    Return errLog

  End Function

#End Region

#End Region

End Class
