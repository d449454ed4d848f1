' Decides, for each option realization, whether it is taboo. A base class holds a fixed
' description, one filter returns a constant, and a compound filter reports taboo when any of its
' sub-filters does. Sub-filters are checked in the order they were added, stopping at the first
' hit.
Option Strict On
Option Explicit On
Option Infer Off

Public MustInherit Class BasicTabooFilter : Implements IRealizationTabooFilter
   Public ReadOnly Property Description As String Implements IRealizationTabooFilter.Description

   Default Public MustOverride ReadOnly Property Test(real As IComplexOptionRealization) As Boolean Implements IRealizationTabooFilter.Test
   ''' <summary>
   ''' The description is set only here; omitting it leaves it empty.
   ''' </summary>
   Protected Sub New(Optional desc As String = "")
      Description = desc
   End Sub
End Class

Public Class TabooAllFilter : Inherits BasicTabooFilter
   Private ReadOnly _makeTaboo As Boolean

   Default Public Overrides ReadOnly Property Test(real As IComplexOptionRealization) As Boolean
      Get
         ' Ignores the realization and returns the constant given at construction.
         Return _makeTaboo
      End Get
   End Property

   Public Sub New(makeTaboo As Boolean)
      ' For example, makeTaboo False yields "Mark all as not taboo".
      MyBase.New(String.Format("Mark all as {0}taboo", If(makeTaboo, "", "not ")))
      _makeTaboo = makeTaboo
   End Sub
End Class

Public Class CompoundTabooFilter : Inherits BasicTabooFilter

   Public ReadOnly Property SubFilters As ICollection(Of IRealizationTabooFilter)

   ''' <summary>
   ''' Acts as a logical OR, so an empty collection returns False and marks nothing taboo.
   ''' </summary>
   Default Public Overrides ReadOnly Property Test(real As IComplexOptionRealization) As Boolean
      Get
         For Each filter As IRealizationTabooFilter In SubFilters
            If filter(real) Then
               Return True
            End If
         Next

         Return False
      End Get
   End Property

   ''' <summary>
   ''' Appends in argument order, which is the order Test checks them.
   ''' </summary>
   Private Sub AddSubfilters(ParamArray subFilters As IRealizationTabooFilter())
      For Each flt As IRealizationTabooFilter In subFilters
         Me.SubFilters.Add(flt)
      Next
   End Sub

   Public Sub New()
      MyBase.New()
      SubFilters = New List(Of IRealizationTabooFilter)(4)
   End Sub

   Public Sub New(desc As String)
      MyBase.New(desc)
      SubFilters = New List(Of IRealizationTabooFilter)(4)
   End Sub

   Public Sub New(ParamArray subFilters As IRealizationTabooFilter())
      MyBase.New()
      Me.SubFilters = New List(Of IRealizationTabooFilter)(4)
      AddSubfilters(subFilters)
   End Sub

   Public Sub New(desc As String, ParamArray subFilters As IRealizationTabooFilter())
      ' Chains to the description constructor so the list exists before sub-filters are added.
      Me.New(desc)
      AddSubfilters(subFilters)
   End Sub
End Class
