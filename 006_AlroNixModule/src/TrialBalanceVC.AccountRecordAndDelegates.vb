' Declares, inside the trial balance view controller, a value record of one account's debit and
' credit totals and three delegate types for work callbacks; nothing here runs logic.
Imports AlroNix.[Module].BusinessObjects.Setting
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data
Imports AlroNix.[Module].BusinessObjects.Common
Imports AlroNix.[Module].BusinessObjects.HR
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports DevExpress.Xpo
Partial Public Class TrialBalanceVC
    Inherits ViewController

    ' Fields...
    Public Structure sReq
        Public AccountNumber As String
        Public ParentAccountNumber As String
        ''' <summary>
        ''' Amounts come in two separate pairs, HUF and DEV, each with its own debit and credit, all
        ''' held as Double.
        ''' </summary>
        Public DebitAmountHUF As Double
        Public CreditAmountHUF As Double
        Public DebitAmountDEV As Double
        Public CreditAmountDEV As Double
        Public IsLastLevel As Boolean
    End Structure

    ''' <summary>
    ''' Both parameterless delegates share one signature, so any method matching one matches the
    ''' other.
    ''' </summary>
    Public Delegate Sub DoWorkEventHandler()
    Public Delegate Sub FinalWorkEventHandler()
    ''' <summary>
    ''' Handlers receive three Long values in minimum, step, maximum order.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
End Class
