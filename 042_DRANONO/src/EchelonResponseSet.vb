Imports Common.Collections
Imports Common.Identified
Imports Common.Serialization
Imports Common.Logging
Imports Common.Databinding

''' <summary>
''' The <see cref="EchelonResponseSet"/> provides a response set for an <see cref="Echelon"/> with a <see cref="SystemOfSystems"/>.
''' </summary>
Public Class EchelonResponseSet
    Inherits ResponseSet

    ''' <summary>
    ''' Returns the owner of response data
    ''' </summary>
    Public Overrides ReadOnly Property Owner As Common.Entities.IEntity
        Get
            Return Me.Echelon
        End Get
    End Property

    Public Overrides ReadOnly Property TimeframeProvider As ITimeframeProvider
        Get
            ' Echelon must be set first, because a Nothing echelon raises a
            ' NullReferenceException here.
            Return Me.Echelon.SystemOfSystems
        End Get
    End Property

    ''' <summary>
    ''' Get the <see cref="Echelon"/> for this responses data.
    ''' </summary>
    Public Property Echelon As Echelon


    ''' <summary>
    ''' Resolves ids to be post serialization.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        ' Only the echelon's constraints are resolved, and the echelon's own id lookup is used
        ' for them.
        ResolveConReferences(Of EchelonConstraint)(Me.Echelon.Constraints, Function(id) Me.Echelon.ResolveID(id))
    End Sub


    ''' <summary>
    ''' Collect the summary of upgrades to be written
    ''' </summary>
    Public Overridable Function WriteUpgrades(Optional leadTabs As Integer = 1, Optional bufWdth As Integer = 100, Optional outTxt As System.Text.StringBuilder = Nothing) As System.Text.StringBuilder
        If outTxt Is Nothing Then outTxt = New System.Text.StringBuilder(2000)
        Dim headBuff As String = ResponseSet.ComputeBuffer(String.Empty, String.Empty, "="c, bufWdth)
        ' Writes only a banner: a blank line, a rule, the title and a rule, each indented by
        ' leadTabs.
        Return outTxt.AppendLine.Append(TAB_LIST(leadTabs)).AppendLine(headBuff).Append(TAB_LIST(leadTabs)).Append("= Upgrades for ").AppendLine(Echelon.StringID).Append(TAB_LIST(leadTabs)).AppendLine(headBuff)
    End Function

    ''' <summary>
    ''' Collect all of the text for this response set.
    ''' </summary>
    Public Overrides Function WriteText(Optional leadTabs As Integer = 1, Optional bufWdth As Integer = 100, Optional outTxt As System.Text.StringBuilder = Nothing) As System.Text.StringBuilder
        ' 2000 is only the starting capacity. A builder passed in is appended to and returned.
        If outTxt Is Nothing Then outTxt = New System.Text.StringBuilder(2000)

        Dim headBuff As String = ResponseSet.ComputeBuffer(String.Empty, String.Empty, leadTabs, "="c, bufWdth)

        ' The banner goes in before the base text so the heading comes before the data.
        outTxt.AppendLine.Append(TAB_LIST(leadTabs)).AppendLine(headBuff).Append(TAB_LIST(leadTabs)).Append("= Solution for ").AppendLine(Echelon.StringID).Append(TAB_LIST(leadTabs)).AppendLine(headBuff)

        Return MyBase.WriteText(leadTabs, bufWdth, outTxt)
    End Function

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As ResponseSet
        Return New EchelonResponseSet(Me, copyUID)
    End Function

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Only the echelon's GUID is written, not the echelon itself.
        into.AddGuid("EchelonID", Echelon.GUID)

        Return errLog
    End Function

    Public Sub New(ech As Echelon)
        Me.Echelon = ech
    End Sub

    Public Sub New(copy As EchelonResponseSet, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        ' The copy shares the same Echelon object with the source.
        Me.Echelon = copy.Echelon
    End Sub
End Class

''' <summary>
''' Gets the <see cref="EchelonResponseSet"/> for a single <see cref="Echelon"/> of the same <see cref="SystemOfSystems"/>.
''' </summary>
Public Class EchelonResponseSetExtractor
    Implements IResponseSetExtractor

    ''' <summary>
    ''' Get the specific <see cref="Echelon"/> to extract.
    ''' </summary>
    Public Property Echelon As Echelon

    ''' <summary>
    ''' Retrieves the <see cref="EchelonResponseSet"/> for the specific <see cref="Echelon"/>.
    ''' </summary>
    Public ReadOnly Property ResponseSet(sosCOnfig As SOSUpgradeConfiguration, Optional forRespFunc As ResponseFunction = Nothing) As ResponseSet Implements IResponseSetExtractor.ResponseSet
        Get
            If forRespFunc Is Nothing Then
                ' With no response function, this returns the echelon's set from the given
                ' configuration.
                Return sosCOnfig.EchelonResponse(Echelon)
            Else
                ' With a response function, the lookup ignores Echelon entirely.
                Return RespFuncSpecificResponseSetExtractor.INSTANCE(sosCOnfig, forRespFunc)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Creates an extractor.
    ''' </summary>
    Public Sub New(Optional ech As Echelon = Nothing)
        Me.Echelon = ech
    End Sub
End Class

''' <summary>
''' A <see cref="MultiSameEchelonExtractor"/> is a base class for extracting <see cref="Echelon"/>s which share the same ID as an original one.
''' </summary>
Public Class MultiSameEchelonExtractor
    ''' <summary>
    ''' Caches one echelon per system of systems. MainEchelon reads the first entry, which is
    ''' the constructor's echelon only while that entry stays first.
    ''' </summary>
    Private ReadOnly _echs As New UIDDictionary(Of SystemOfSystems, Echelon)(10)

    Public ReadOnly Property MainEchelon As Echelon
        Get
            Return _echs.First.Value
        End Get
    End Property

    Protected Function FindEchelon(sos As SystemOfSystems) As Echelon
        Dim foundEch As Echelon = Nothing

        ' Hits include the main echelon's own system of systems.
        If _echs.TryGetValue(sos, foundEch) Then Return foundEch

        Dim mainEch = MainEchelon
        ' The first sub-echelon equal apart from GUIDs wins and is cached. Misses are not
        ' cached, so each later call scans again and returns Nothing.
        For Each ech In sos.Subechelons
            If ech.NonGUIDEquals(mainEch) Then
                _echs.Add(sos, ech)
                Return ech
            End If
        Next

        Return Nothing
    End Function

    Public Sub New(mainEch As Echelon)
        ' mainEch is dereferenced, so it must not be Nothing.
        _echs.Add(mainEch.SystemOfSystems, mainEch)
    End Sub
End Class

''' <summary>
''' The <see cref="MultiSameEchelonResponseSetExtractor"/> is for extract <see cref="ResponseSet"/> for <see cref="Echelon"/>s from other <see cref="SystemOfSystems"/> which are non-guid equal to the original <see cref="Echelon"/>.
''' </summary>
Public Class MultiSameEchelonResponseSetExtractor
    Inherits MultiSameEchelonExtractor
    Implements IResponseSetExtractor

    Public ReadOnly Property ResponseSet(sosConfig As SOSUpgradeConfiguration, Optional forRespFunc As ResponseFunction = Nothing) As ResponseSet Implements IResponseSetExtractor.ResponseSet
        Get
            Dim ech As Echelon = FindEchelon(sosConfig.SystemOfSystems)

            ' Returns Nothing when the configuration's system of systems has no matching
            ' echelon, so callers must handle that.
            If ech Is Nothing Then Return Nothing

            If forRespFunc Is Nothing Then
                Return sosConfig.EchelonResponse(ech)
            Else
                ' Here the matched echelon only acts as a presence check. Without a match,
                ' Nothing is returned even for a given function.
                Return RespFuncSpecificResponseSetExtractor.INSTANCE(sosConfig, forRespFunc)
            End If
        End Get
    End Property

    Public Sub New(mainEch As Echelon)
        MyBase.New(mainEch)
    End Sub
End Class
