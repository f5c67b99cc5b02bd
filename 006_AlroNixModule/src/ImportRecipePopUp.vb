' Non-persistent holder for a single Recipe reference, hidden from navigation and not creatable as
' a new item from the UI; its constructor and AfterConstruction add nothing to the base class.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Controllers
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.ViewVariantsModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Xpo
Imports DevExpress.XtraScheduler
Imports Newtonsoft.Json
Imports DevExpress.Persistent.Base.General
Imports DevExpress.XtraEditors


<DefaultClassOptions, NonPersistent, NavigationItem(False), CreatableItem(False)> _
Public Class ImportRecipePopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' This is an auto-implemented property, so unlike the SetPropertyValue-backed properties it
    ''' raises no change notification when assigned.
    ''' </summary>
    Public Property Recipe As Recipe


End Class
