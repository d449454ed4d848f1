' Combines the design space maps of a system of systems and each of its selected models into one
' global variable vector. The constructor maps the system first and then each selected model in
' turn. Each gets a contiguous index range, and the variable, constant and option-variable totals
' are summed. OrderOfLoading keeps that sequence so Summarize reports in it, and the search space
' size is the product of the per-map sizes.
Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Util

Public Class DesignSpace

#Region "Properties"

    Private ReadOnly _subMaps As Dictionary(Of IUniquelyIdentified, DesignSpaceMap)
    Private ReadOnly _loadOrder As List(Of IUniquelyIdentified)
    ''' <summary>
    ''' Inclusive first and last global variable index of each entity's block, or (-1, -1) when the
    ''' entity has no variables.
    ''' </summary>
    Private ReadOnly _bounds As Dictionary(Of IUniquelyIdentified, Pair(Of Integer, Integer))

#End Region

#Region "Accessors"

    Public Property TotalOptionVariables As Integer = 0
    Public Property TotalVariables As Integer = 0
    Public Property TotalConstants As Integer = 0

    ''' <summary>
    ''' Returns Nothing for an entity that was not mapped, whereas Bounds throws
    ''' KeyNotFoundException for one.
    ''' </summary>
    Default Public ReadOnly Property SubMap(ofEnt As IUniquelyIdentified) As DesignSpaceMap
        Get
            Dim toRet As DesignSpaceMap = Nothing
            _subMaps.TryGetValue(ofEnt, toRet)
            Return toRet
        End Get
    End Property

    Public ReadOnly Property OrderOfLoading As IReadOnlyList(Of IUniquelyIdentified)
        Get
            Return _loadOrder
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Maps without variables are skipped so they add no factor; a zero product returns at once
    ''' since no later factor can change it, and sizes 4 and 6 give 24.
    ''' </summary>
    Public Function ComputeSizeOfSearchSpace() As BigInteger
        Dim totSize As BigInteger = 1
        Dim tmpSize As BigInteger

        For Each eachMap In _subMaps.Values
            If eachMap.NumVariables = 0 Then Continue For

            tmpSize = eachMap.ComputeSizeOfSearchSpace()
            totSize *= tmpSize
            If totSize = 0 Then Return totSize
        Next

        Return totSize
    End Function

    Public ReadOnly Property Bounds(ofEnt As IUniquelyIdentified) As Pair(Of Integer, Integer)
        Get
            Return _bounds(ofEnt)
        End Get
    End Property

    Public Function Summarize() As String
        Dim sb As New Text.StringBuilder(10 * 1024)
        Dim sw As New IO.StringWriter(sb)
        Dim lineSep As String = New String("="c, 80)

        sw.WriteLine("Total Optimization Space")
        sw.Write(TotalVariables)
        sw.WriteLine(" design variables (x)")
        sw.Write(TotalConstants)
        sw.WriteLine(" design constants (c)")

        sw.Write("Size of Design Space: ")
        Dim sz As BigInteger = ComputeSizeOfSearchSpace()
        sw.WriteLine(sz.ToString("E"))
        sw.WriteLine(lineSep)
        sw.WriteLine()

        Dim curMap As DesignSpaceMap
        ' Follows load order, system first, and skips empty maps; each map is written without its
        ' own totals because the overall ones were printed above.
        For Each eachModel In Me._loadOrder
            curMap = Me._subMaps(eachModel)
            If curMap.IsEmpty Then Continue For

            sw.WriteLine(lineSep)
            sw.WriteLine(curMap.TimeframeProvider.StringID)
            sw.WriteLine(lineSep)
            sw.WriteLine()
            sw.WriteLine(curMap.Summarize(False))
            sw.WriteLine()
        Next

        Return sw.ToString()
    End Function

#End Region

#Region "Constructor"

    Public Sub New(forSOS As SystemOfSystems)
        Dim comp As UniquelyIdentifiedComparer(Of IUniquelyIdentified) = UniquelyIdentifiedComparer(Of IUniquelyIdentified).INSTANCE
        _subMaps = New Dictionary(Of IUniquelyIdentified, DesignSpaceMap)(1 + forSOS.SelectedModels.Count, comp)
        _bounds = New Dictionary(Of IUniquelyIdentified, Pair(Of Integer, Integer))(1 + forSOS.SelectedModels.Count, comp)
        _loadOrder = New List(Of IUniquelyIdentified)(forSOS.SelectedModels.Count)

        ' configure system first
        Dim sosMap As DesignSpaceMap = SOSConfigurationFormulator.MapDesignSpace(forSOS)
        _subMaps(forSOS) = sosMap
        _loadOrder.Add(forSOS)

        _bounds(forSOS) = If(sosMap.NumVariables > 0, MakePair(Of Integer, Integer)(0, sosMap.NumVariables - 1), MakePair(Of Integer, Integer)(-1, -1))
        ' Index of the last variable assigned so far; with no system variables it is -1, so the
        ' first model block starts at 0.
        Dim curVarIndex As Integer = Math.Max(sosMap.NumVariables - 1, -1)
        TotalVariables += sosMap.NumVariables
        TotalConstants += sosMap.NumConstants
        TotalOptionVariables += sosMap.NumOptionVariables

        Dim submap As DesignSpaceMap
        For Each eachModel In forSOS.SelectedModels
            submap = ModelConfigurationFormulator.MapDesignSpace(eachModel)
            _subMaps(eachModel) = submap
            _loadOrder.Add(eachModel)

            ' Blocks follow one another: with 3 system variables the system gets (0, 2) and
            ' curVarIndex is 2, a model with 4 variables then gets (3, 6) and moves it to 6, and a
            ' model with none gets (-1, -1) and leaves it unchanged.
            _bounds(eachModel) = If(submap.NumVariables = 0,
                                    New Pair(Of Integer, Integer)(-1, -1),
                                    New Pair(Of Integer, Integer)(curVarIndex + 1, curVarIndex + submap.NumVariables))
            curVarIndex += submap.NumVariables
            TotalVariables += submap.NumVariables
            TotalConstants += submap.NumConstants
            TotalOptionVariables += submap.NumOptionVariables
        Next

    End Sub

#End Region

End Class
