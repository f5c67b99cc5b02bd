' Non-persistent popup object that carries a single free-text description.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp
Imports System.ComponentModel
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent()>
Public Class ImmovablesCostRecordDescriptionPopup
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    ''' <summary>
    ''' Size(-1) removes the length limit on the text.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String

End Class
