' Defines a persistent XPO record that attaches one chart-of-accounts entry, stored as an account
' number and short name, to a GLReport. Records are kept out of navigation and the New menu, so
' they are reached through their report. The appearance rule reads the owning report's InPublic
' flag to decide whether the selection action is shown.
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.Utils.Layout
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' With DeferredDeletion(False), deleting a record removes its row instead of marking it. The
''' Appearance criterion goes through GLReport, so when GLReport is null it does not match and the
''' action stays visible.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
<Appearance("Hide GLReportChartOfAccounts Actions when InPublic", TargetItems:="aSelectChartOfAccounts_DTR", Criteria:="GLReport.InPublic=True", AppearanceItemType:="Action", Visibility:=ViewItemVisibility.Hide)> _
Public Class GLReportChartOfAccounts
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.
    End Sub

    ''' <summary>
    ''' Runs only when a new object is created, not when one is loaded, so default values belong
    ''' here rather than in the constructor.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _GLReport As GLReport
    ''' <summary>
    ''' This is the many side of a one-to-many association. XPO pairs the two ends by this name, so
    ''' it must match the name declared on the GLReport side.
    ''' </summary>
    <Association("GLReport-GLReportChartOfAccounts", GetType(GLReport))> _
    Public Property GLReport() As GLReport
        Get
            Return Me._GLReport
        End Get
        Set(ByVal value As GLReport)
            SetPropertyValue("GLReport", Me._GLReport, value)
        End Set
    End Property

    Private _AccountNumber As String
    Public Property AccountNumber() As String
        Get
            Return Me._AccountNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("AccountNumber", Me._AccountNumber, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

End Class
