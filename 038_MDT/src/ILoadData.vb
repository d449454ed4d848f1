' Declares Byte-backed enumerations whose Display attributes supply the labels shown for demand
' types, demand periods, hours of the day and days of the week. Every member starts at 1, so a
' zero value, the default for an unset field, matches none of them.
Imports System.ComponentModel.DataAnnotations

#Region " ENUMERATIONS "

''' <summary>
''' The peak members here are 3 to 5 but 1 to 3 in DemandPeriodEnum, so casting a number from one
''' enum to the other picks a different member; match on name or label instead.
''' </summary>
Public Enum DemandTypeEnum As Byte
    <Display(name:="Coincident")> Coincident = 1
    <Display(name:="Non-Coincident")> Non_Coincident = 2
    <Display(name:="On-Peak")> On_Peak = 3
    <Display(name:="Mid-Peak")> Mid_Peak = 4
    <Display(name:="Off-Peak")> Off_Peak = 5
End Enum

Public Enum DemandPeriodEnum As Byte
    <Display(name:="On-Peak")> ON_PEAK = 1
    <Display(name:="Mid-Peak")> MID_PEAK = 2
    <Display(name:="Off-Peak")> OFF_PEAK = 3
End Enum

''' <summary>
''' Each value is the hour plus one; name labels the hour's first minute and shortName its last, so
''' HOUR_13 = 14 shows 13:00 and 13:59.
''' </summary>
Public Enum HourEnum As Byte
    <Display(name:="00:00", shortName:="00:59")> HOUR_0 = 1
    <Display(name:="01:00", shortName:="01:59")> HOUR_1 = 2
    <Display(name:="02:00", shortName:="02:59")> HOUR_2 = 3
    <Display(name:="03:00", shortName:="03:59")> HOUR_3 = 4
    <Display(name:="04:00", shortName:="04:59")> HOUR_4 = 5
    <Display(name:="05:00", shortName:="05:59")> HOUR_5 = 6
    <Display(name:="06:00", shortName:="06:59")> HOUR_6 = 7
    <Display(name:="07:00", shortName:="07:59")> HOUR_7 = 8
    <Display(name:="08:00", shortName:="08:59")> HOUR_8 = 9
    <Display(name:="09:00", shortName:="09:59")> HOUR_9 = 10
    <Display(name:="10:00", shortName:="10:59")> HOUR_10 = 11
    <Display(name:="11:00", shortName:="11:59")> HOUR_11 = 12
    <Display(name:="12:00", shortName:="12:59")> HOUR_12 = 13
    <Display(name:="13:00", shortName:="13:59")> HOUR_13 = 14
    <Display(name:="14:00", shortName:="14:59")> HOUR_14 = 15
    <Display(name:="15:00", shortName:="15:59")> HOUR_15 = 16
    <Display(name:="16:00", shortName:="16:59")> HOUR_16 = 17
    <Display(name:="17:00", shortName:="17:59")> HOUR_17 = 18
    <Display(name:="18:00", shortName:="18:59")> HOUR_18 = 19
    <Display(name:="19:00", shortName:="19:59")> HOUR_19 = 20
    <Display(name:="20:00", shortName:="20:59")> HOUR_20 = 21
    <Display(name:="21:00", shortName:="21:59")> HOUR_21 = 22
    <Display(name:="22:00", shortName:="22:59")> HOUR_22 = 23
    <Display(name:="23:00", shortName:="23:59")> HOUR_23 = 24
End Enum

''' <summary>
''' Sunday is 1 through Saturday 7; ILoadContainer.StartDay uses this type for the day on which
''' observations start.
''' </summary>
Public Enum DayTypeEnum As Byte
    <Display(name:="Sunday")> Sunday = 1
    <Display(name:="Monday")> Monday = 2
    <Display(name:="Tuesday")> Tuesday = 3
    <Display(name:="Wednesday")> Wednesday = 4
    <Display(name:="Thursday")> Thursday = 5
    <Display(name:="Friday")> Friday = 6
    <Display(name:="Saturday")> Saturday = 7
End Enum

#End Region
