Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Stored as a Byte. Each Display name gives the label shown for that sort kind.
''' </summary>
Public Enum SortType As Byte
    <Display(Name:="Quick")>
    Quick = 0
    <Display(Name:="Stable")>
    [Stable] = 1
    <Display(Name:="Default")>
    [Default] = 2
End Enum
