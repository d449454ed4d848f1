' Names three sort choices stored as a Byte: Quick (0), Stable (1) and Default (2), each with a
' Display name. Every other member is an alias equal to one of those three, so code that reads the
' value cannot tell the aliases apart.
Imports System.ComponentModel.DataAnnotations

Public Enum SortType As Byte
    <Display(Name:="Quick")>
    Quick = 0
    <Display(Name:="Stable")>
    [Stable] = 1
    <Display(Name:="Default")>
    [Default] = 2
    ' Other names the callers pass for the same algorithms.
    Ascending = [Default]
    ASC = [Default]
    NotSorted = [Default]
    Unsorted = [Default]
    None = [Default]
    Manual = [Default]
    Sorted = [Default]
    ByKey = [Default]
    ByDateCreatedDescending = [Default]
    ADD_ORDER = [Default]
    Automatic = [Default]
    AUTO = [Default]
    USE_DEFAULT = [Default]
    Deferred = [Default]
    Sortable = [Default]
    Basic = [Default]
    AddIfMissing = [Default]
    Replace = [Default]
    QUICK_SORT = Quick
    MERGE_SORT = [Stable]
    Insertion = [Stable]
    INSERTION_SORT = [Stable]
End Enum
