' Describes one timeframe provider's share of the design space as two sub-maps over the same
' technology options, one for single-choice and one for multi-choice options, sharing one local
' variable index range. Single-choice variables take indices 0 to NumSingle-1 and multi-choice
' variables follow them. So every multi-choice accessor subtracts the single map's variable count
' from an incoming index and adds it to an outgoing one. The constructor only builds the sub-maps,
' and MapTheSpace fills their choices; sizes and summaries combine both sub-maps.
Imports System.Numerics
Imports Common.Collections
Imports Common.Util

Public Class DesignSpaceMap

#Region "Properties"

    Public Property TimeframeProvider As ITimeframeProvider

    Public Property SingleChoiceOptionDesignSpaceMap As SingleOptionDesignSpaceMap

    Public Property MultiChoiceOptionDesignSpaceMap As MultiOptionDesignSpaceMap

    ''' <summary>
    ''' True only when both sub-maps report empty; Summarize here and in DesignSpace use it to skip
    ''' output.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Me.SingleChoiceOptionDesignSpaceMap.IsEmpty AndAlso Me.MultiChoiceOptionDesignSpaceMap.IsEmpty
        End Get
    End Property

#End Region

#Region "Accessors"

    Public Function GetSingleChangeOptionVariableIndex(tecOpt As TechnologyOption) As Integer
        Return Me.SingleChoiceOptionDesignSpaceMap.GetOptionVariableIndex(tecOpt)
    End Function

    Public Function TotalSingleOptionChoiceIndices(varIndex As Integer) As Integer
        Return Me.SingleChoiceOptionDesignSpaceMap.TotalOptionChoiceIndices(varIndex)
    End Function

    Public Function GetSingleChangeOption(forVarIndex As Integer) As TechnologyOption
        Return Me.SingleChoiceOptionDesignSpaceMap.GetOption(forVarIndex)
    End Function

    ''' <summary>
    ''' Returns the multi-choice variable range shifted into this map's index space, and a negative
    ''' first index comes back unshifted; with 5 single-choice variables, a range (0, 3) becomes (5,
    ''' 8).
    ''' </summary>
    Default Public ReadOnly Property MultiOptionVariableRange(tecOpt As TechnologyOption) As Pair(Of Integer, Integer)
        Get
            Dim tmp As Pair(Of Integer, Integer) = Me.MultiChoiceOptionDesignSpaceMap(tecOpt)
            If tmp.First < 0 Then Return tmp

            Dim offset As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
            tmp.First += offset
            tmp.Second += offset
            Return tmp
        End Get
    End Property

    ''' <summary>
    ''' A negative index from the multi map is passed back without the offset so callers can still
    ''' test for it; with 5 single variables, a multi index 2 becomes 7.
    ''' </summary>
    Public Function GetMultiOptionVariableIndex(optIndex As Integer, d As Date) As Integer
        Dim tmp As Integer = Me.MultiChoiceOptionDesignSpaceMap.GetOptionVariableIndex(optIndex, d)
        If tmp < 0 Then Return tmp
        Dim offset As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        Return tmp + offset
    End Function

    Public Function GetMultiOptionVariableIndex(tecOpt As TechnologyOption, d As Date) As Integer
        Dim tmp As Integer = Me.MultiChoiceOptionDesignSpaceMap.GetOptionVariableIndex(tecOpt, d)
        If tmp < 0 Then Return tmp
        Dim offset As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        Return tmp + offset
    End Function

    ''' <summary>
    ''' varIndex is in this map's combined space, so it is first turned back into a multi-map index,
    ''' e.g. 7 becomes 2 when there are 5 single variables.
    ''' </summary>
    Public Function GetMultiOptionChoiceIndex(varIndex As Integer, ofSubopt As TechnologySuboption, allSubopts As IReadOnlyList(Of TechnologySuboption)) As Integer
        Dim numSingleVars As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        Return Me.MultiChoiceOptionDesignSpaceMap.GetOptionChoiceIndex(varIndex - numSingleVars, ofSubopt, allSubopts)
    End Function

    Public Function GetMultiOptionChoiceIndex(varIndex As Integer, subOptIndex As Integer) As Integer
        Dim numSingleVars As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        Return Me.MultiChoiceOptionDesignSpaceMap.GetOptionChoiceIndex(varIndex - numSingleVars, subOptIndex)
    End Function

    Public ReadOnly Property MultiOptionChoice(varIndex As Integer, cIndex As Integer) As Integer
        Get
            Dim numSingleVars As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
            Return Me.MultiChoiceOptionDesignSpaceMap.OptionChoice(varIndex - numSingleVars, cIndex)
        End Get
    End Property

    Public Function GetMultiOptionChoice(varIndex As Integer, cIndex As Integer) As TechnologySuboption
        Dim numSingleVars As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        Return Me.MultiChoiceOptionDesignSpaceMap.GetOptionChoice(varIndex - numSingleVars, cIndex)
    End Function

    Public Function TotalMultiOptionChoiceIndices(varIndex As Integer) As Integer
        Dim numSingleVars As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        Return Me.MultiChoiceOptionDesignSpaceMap.TotalOptionChoiceIndices(varIndex - numSingleVars)
    End Function

    Public Function GetMultiOptionIndex(forVarIndex As Integer) As Integer
        Dim numSingleVars As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        Return Me.MultiChoiceOptionDesignSpaceMap.GetOptionIndex(forVarIndex - numSingleVars)
    End Function

    Public Function GetMultiOptionAndDate(forVarIndex As Integer) As Pair(Of Integer, Date)
        Dim numSingleVars As Integer = Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        Return Me.MultiChoiceOptionDesignSpaceMap.GetOptionAndDate(forVarIndex - numSingleVars)
    End Function

    Public ReadOnly Property NumVariables As Integer
        Get
            Return Me.SingleChoiceOptionDesignSpaceMap.NumVariables + Me.MultiChoiceOptionDesignSpaceMap.NumVariables
        End Get
    End Property

    Public ReadOnly Property NumConstants As Integer
        Get
            Return Me.SingleChoiceOptionDesignSpaceMap.NumConstants + Me.MultiChoiceOptionDesignSpaceMap.NumConstants
        End Get
    End Property

    ''' <summary>
    ''' Computed with the same sum as NumVariables.
    ''' </summary>
    Public ReadOnly Property NumOptionVariables As Integer
        Get
            Return Me.SingleChoiceOptionDesignSpaceMap.NumVariables + Me.MultiChoiceOptionDesignSpaceMap.NumVariables
        End Get
    End Property

    Public ReadOnly Property NumSingleChangeOptionVariables As Integer
        Get
            Return Me.SingleChoiceOptionDesignSpaceMap.NumVariables
        End Get
    End Property

    Public ReadOnly Property NumMultiChangeOptionVariables As Integer
        Get
            Return Me.MultiChoiceOptionDesignSpaceMap.NumVariables
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Each sub-map's size counts only when it has variables, otherwise it is a factor of 1, and
    ''' the result is 0 when both sub-sizes are 0; with single size 6 and no multi variables the
    ''' result is 6.
    ''' </summary>
    Public Function ComputeSizeOfSearchSpace() As BigInteger
        Dim singleMap As SingleOptionDesignSpaceMap = Me.SingleChoiceOptionDesignSpaceMap
        Dim multiMap As MultiOptionDesignSpaceMap = Me.MultiChoiceOptionDesignSpaceMap

        Dim singleSize As BigInteger = singleMap.ComputeSizeOfSearchSpace()
        Dim multiSize As BigInteger = multiMap.ComputeSizeOfSearchSpace()

        Dim otherSize As Integer = 0
        If singleSize = 0 AndAlso multiSize = 0 AndAlso otherSize = 0 Then Return 0

        Return If(singleMap.NumVariables > 0, singleSize, 1) * If(multiMap.NumVariables > 0, multiSize, 1)
    End Function

    ''' <summary>
    ''' Empty maps give an empty string unless writeIfEmpty is set. writeTotal adds counts and the
    ''' size in scientific notation before the two sub-map sections. DesignSpace turns it off
    ''' because it writes the overall totals itself.
    ''' </summary>
    Public Function Summarize(Optional writeTotal As Boolean = True, Optional writeIfEmpty As Boolean = False) As String
        If Me.IsEmpty AndAlso Not writeIfEmpty Then Return String.Empty

        Dim sb As New Text.StringBuilder(10 * 1024)
        Dim sw As New IO.StringWriter(sb)
        Dim lineSep As String = New String("="c, 80)

        If writeTotal Then
            sw.WriteLine("Total Optimization Space")
            sw.Write(Me.NumVariables)
            sw.WriteLine(" design variables (x)")
            sw.Write(Me.NumConstants)
            sw.WriteLine(" design constants (c)")

            sw.Write("Size of Design Space: ")
            Dim sz As BigInteger = Me.ComputeSizeOfSearchSpace()
            sw.WriteLine(sz.ToString("E"))
            sw.WriteLine(lineSep)
            sw.WriteLine()
        End If

        sw.WriteLine("Single Choice Option Space")
        Me.SingleChoiceOptionDesignSpaceMap.Summarize(sw)
        sw.WriteLine(lineSep)
        sw.WriteLine()

        sw.WriteLine("Multiple Choice Option Space")
        Me.MultiChoiceOptionDesignSpaceMap.Summarize(sw)
        sw.WriteLine(lineSep)
        sw.WriteLine()

        Return sw.ToString()
    End Function

    ''' <summary>
    ''' Protected, so a derived type calls this after the base constructor has created both
    ''' sub-maps; single-choice choices are mapped before multi-choice ones.
    ''' </summary>
    Protected Sub MapTheSpace()
        SingleChoiceOptionDesignSpaceMap.MapAllChoices()
        MultiChoiceOptionDesignSpaceMap.MapAllChoices()
    End Sub

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Both sub-maps get the same provider and option list, and the provider is kept so summaries
    ''' can name this map.
    ''' </summary>
    Protected Sub New(provider As ITimeframeProvider, tecOpts As IReadOnlyList(Of TechnologyOption))
        TimeframeProvider = provider

        SingleChoiceOptionDesignSpaceMap = New SingleOptionDesignSpaceMap(provider, tecOpts)
        MultiChoiceOptionDesignSpaceMap = New MultiOptionDesignSpaceMap(provider, tecOpts)
    End Sub

#End Region

End Class
