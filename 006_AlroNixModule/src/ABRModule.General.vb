' Enumerations for choosing a day of the month, or the last day, and a day of the week.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo

Public Enum eDayOfMonth
    ''' <summary>
    ''' eLastDay is -1, so it never equals a real day; e2 to e31 take 2 to 31 by implicit increment,
    ''' so e15 is 15.
    ''' </summary>
    eLastDay = -1
    e1 = 1
    e2
    e3
    e4
    e5
    e6
    e7
    e8
    e9
    e10
    e11
    e12
    e13
    e14
    e15
    e16
    e17
    e18
    e19
    e20
    e21
    e22
    e23
    e24
    e25
    e26
    e27
    e28
    e29
    e30
    e31
End Enum


Public Enum eDayOfWeek
    eMonday = DayOfWeek.Monday
    eTuesday = DayOfWeek.Tuesday
    eWednesday = DayOfWeek.Wednesday
    eThursday = DayOfWeek.Thursday
    eFriday = DayOfWeek.Friday
    eSaturday = DayOfWeek.Saturday
    ''' <summary>
    ''' Sunday is 7 instead of DayOfWeek.Sunday's 0, so weekdays run 1 to 7 from Monday, and a
    ''' direct cast of DayOfWeek.Sunday matches no member.
    ''' </summary>
    eSunday = 7
End Enum
