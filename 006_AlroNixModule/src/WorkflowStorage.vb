' Enumerations for a state shown with images and for an alert schedule type.
Imports Microsoft.VisualBasic
Imports System
Imports System.ServiceModel
Imports Newtonsoft.Json.Linq
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Kpi
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Utils
Imports DevExpress.Xpo

Public Enum State
    ''' <summary>
    ''' ImageName gives each state its icon; these six states take 0 to 5 implicitly, so the
    ''' explicit 6 to 8 below continue without a gap.
    ''' </summary>
    <ImageName("certificate_add")> Preparation
    <ImageName("certificate_new")> Ready
    <ImageName("certificate_ok")> Signed
    <ImageName("certificate_delete")> Terminating
    <ImageName("certificate_broken")> Closed
    <ImageName("certificate_warning")> Waiting
    Code = 6 ' named by the Windows module
    FirstStatement = 7 ' named by the Windows module
    Hatályos = 8 ' named by the Windows module
End Enum


''' <summary>
''' eNormal is 0, so a default value selects it.
''' </summary>
Public Enum eAlertType
    eNormal
    eDaily
    eWeekly
    eMonthly
    eOnLoggedOn
    eOnLoggingOff
End Enum
