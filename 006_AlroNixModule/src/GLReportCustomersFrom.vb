' Defines a persistent XPO record that links one CustomersFrom value to a GLReport through the
' GLReport-GLReportCustomersFrom association. Like the chart-of-accounts link, it is hidden from
' navigation and the New menu. When the parent report's InPublic is True, its selection action is
' hidden.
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
''' The rule hides the action aSelectCustomersFrom_DTR while GLReport.InPublic is True. Because
''' deferred deletion is off, deleted records are removed outright.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
<Appearance("Hide GLReportCustomersFrom Actions when InPublic", TargetItems:="aSelectCustomersFrom_DTR", Criteria:="GLReport.InPublic=True", AppearanceItemType:="Action", Visibility:=ViewItemVisibility.Hide)> _
Public Class GLReportCustomersFrom
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _GLReport As GLReport
    ''' <summary>
    ''' The association name must match the collection declared on GLReport for XPO to keep both
    ''' sides in step.
    ''' </summary>
    <Association("GLReport-GLReportCustomersFrom", GetType(GLReport))> _
    Public Property GLReport() As GLReport
        Get
            Return Me._GLReport
        End Get
        Set(ByVal value As GLReport)
            SetPropertyValue("GLReport", Me._GLReport, value)
        End Set
    End Property

    ''' <summary>
    ''' This reference has no Association attribute, so it is stored only as a foreign key column
    ''' with no reverse collection.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
End Class
