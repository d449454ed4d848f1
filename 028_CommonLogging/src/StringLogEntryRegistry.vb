''' <summary>
''' Creates Log Entry IDs that have Log-Category-specific prefixes
''' (the category's short display name) followed by incremental integers.
''' The starting increment values may be given as arguments to the constructor.
''' This is very helpful to allow the hook-up of help-URLs to Log Entries
''' for later interactive display of greater info regarding each LogEntry.
''' </summary>
Public Class StringLogEntryRegistry(Of IIDT)
    Inherits LogEntryRegistry(Of IIDT, String)

    ''' <summary>
    ''' Holds the highest numeric suffix seen or issued for each category; the next generated tag
    ''' uses this value plus one. Every constructor adds a key for each LogCategories member, so the
    ''' indexer lookups below find every defined category.
    ''' </summary>
    Private _maxVals As Dictionary(Of LogCategories, Int32)

#Region " Methods "

    ''' <summary>
    ''' After the base registration, the text after the category prefix is parsed and the stored
    ''' maximum is raised to it. For example, "W0042" with prefix "W" lifts Warning's maximum to 42
    ''' if it was lower, so later generated Warning tags continue above it. A suffix that doesn't
    ''' parse leaves the maximum unchanged.
    ''' </summary>
    Public Overrides Function RegisterEntry(ByVal forEntTpe As Type, ByVal iid As IIDT, ByVal lep As LogEntryPrototype) As String
        Dim ID As String = MyBase.RegisterEntry(forEntTpe, iid, lep)
        Dim err As Int32 = 0
        If Int32.TryParse(ID.Substring(GetCatPrefix(lep.Category).Length), err) Then
            _maxVals(lep.Category) = Math.Max(err, _maxVals(lep.Category))
        End If
        Return ID
    End Function

    Protected Overrides Function GenerateNextTag(forCategory As LogCategories) As String
        Return GenerateNextTag(GetCatPrefix(forCategory), forCategory)
    End Function

    Protected Overloads Function GenerateNextTag(catPrefix As String, ByVal forCategory As LogCategories) As String
        ' The number is padded to at least four digits: a stored maximum of 41 gives prefix &
        ' "0042", and values above 9999 just grow wider.
        Return catPrefix & (_maxVals(forCategory) + 1).ToString("0000")
    End Function

    Protected Function GetCatPrefix(ByVal forCategory As LogCategories) As String
        ' The prefix comes from the ShortName display attribute on the category, e.g. "STRT" for
        ' Start.
        Return Util.UtilFuncs.GetEnumDisplayValue(Of LogCategories)(forCategory, "ShortName")
    End Function

    ''' <summary>
    ''' Returns the stored maximum itself, not the maximum plus one.
    ''' </summary>
    Protected Function GetNextValue(ByVal forCategory As LogCategories) As Int32
        Return _maxVals(forCategory)
    End Function
#End Region

#Region " New "
    Public Sub New()
        MyBase.New()
        _maxVals = New Dictionary(Of LogCategories, Int32)(System.Enum.GetValues(GetType(LogCategories)).Length)
        Dim c As LogCategories
        For Each eVal In System.Enum.GetValues(GetType(LogCategories))
            c = CType(eVal, Common.Logging.LogCategories)
            _maxVals.Add(c, 0)
        Next
    End Sub

    ''' <summary>
    ''' Stores startIndex - 1 so that the first generated tag in each category carries startIndex
    ''' itself.
    ''' </summary>
    Public Sub New(ByVal startIndex As Int32)
        MyBase.New()
        _maxVals = New Dictionary(Of LogCategories, Int32)(System.Enum.GetValues(GetType(LogCategories)).Length)
        Dim c As LogCategories
        For Each eVal In System.Enum.GetValues(GetType(LogCategories))
            c = CType(eVal, Common.Logging.LogCategories)
            _maxVals.Add(c, startIndex - 1)
        Next
    End Sub

    ''' <summary>
    ''' Categories missing from startVals start as if given 1. Each stored value is one less than
    ''' its start, so the first tag uses the start value.
    ''' </summary>
    Public Sub New(ByVal startVals As Dictionary(Of Common.Logging.LogCategories, Int32))
        MyBase.New()
        _maxVals = New Dictionary(Of LogCategories, Int32)(System.Enum.GetValues(GetType(LogCategories)).Length)
        Dim err As Int32 = 0
        Dim c As LogCategories
        For Each eVal In System.Enum.GetValues(GetType(LogCategories))
            c = CType(eVal, Common.Logging.LogCategories)
            If Not startVals.TryGetValue(c, err) Then
                err = 1
            End If
            _maxVals.Add(c, err - 1)
        Next
    End Sub

#End Region
End Class
