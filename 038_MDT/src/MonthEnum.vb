' Byte-backed months numbered from 1, so February is 2 and December is 12. No member has the value
' 0, which is the default of an unset MonthEnum.
Imports Common.Extensions.Enums
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Enumeration of Months in the Year
''' </summary>
Public Enum MonthEnum As Byte
    <Display(Name:="January")>
    January = 1
    <Display(Name:="February")>
    February
    <Display(Name:="March")>
    March
    <Display(Name:="April")>
    April
    <Display(Name:="May")>
    May
    <Display(Name:="June")>
    June
    <Display(Name:="July")>
    July
    <Display(Name:="August")>
    August
    <Display(Name:="September")>
    September
    <Display(Name:="October")>
    October
    <Display(Name:="November")>
    November
    <Display(Name:="December")>
    December
End Enum
