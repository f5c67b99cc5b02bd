' Non-persistent popup model with a RecipeTo, a StorageComputed and two quantities. Its properties
' are auto-implemented, so assignments bypass SetPropertyValue and raise no change notification.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions, NonPersistent(), NavigationItem(False), CreatableItem(False)> _
Partial Public Class RecipeExecutionSimplePopupTo
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Property RecipeTo As RecipeTo
    Property StorageComputed As StorageComputed
    Property QTTNeed As Double
    Property QTTDifferent As Double


End Class
