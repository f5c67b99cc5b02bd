' Defines a persistent XPO record that pairs a library User with a GLReport through the
' GLReport-GLReportUsers association, giving a report its list of users. The record is hidden from
' navigation and the New menu. Both references are set independently, and nothing here checks
' them.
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
''' No DeferredDeletion attribute is given, so the BaseObject default applies. Deleted rows are
''' marked rather than removed, unlike the link classes that turn it off.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class GLReportUsers
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.
    End Sub

    ''' <summary>
    ''' Runs only for newly created objects, not loaded ones, so any initial values would go here.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _GLReport As GLReport
    <Association("GLReport-GLReportUsers", GetType(GLReport))> _
    Public Property GLReport() As GLReport
        Get
            Return Me._GLReport
        End Get
        Set(ByVal value As GLReport)
            SetPropertyValue("GLReport", Me._GLReport, value)
        End Set
    End Property

    ''' <summary>
    ''' The type is fully qualified, so the reference resolves to the library's User class whatever
    ''' other User types are in scope.
    ''' </summary>
    Private _User As DevExpress.Persistent.BaseImpl.User
    Public Property User() As DevExpress.Persistent.BaseImpl.User
        Get
            Return Me._User
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("User", Me._User, value)
        End Set
    End Property


End Class
