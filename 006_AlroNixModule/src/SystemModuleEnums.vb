' Enumerations for a dashboard's viewer or designer mode and for the date-year criteria default,
' where NotSet is -1 and 0 means the current year only.
Option Strict On

Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Xpo

Public Enum DashboardViewMode
    Viewer
    Designer
End Enum

Public Enum DefaultDateYearInCriteriaEnum
    NotSet = -1
    CurrentYearOnly = 0
    CurrentYearAndPrevYear = 1
End Enum
