' Carries a division's percentage and its DEV and HUF amounts as NonPersistent auto-properties, so
' the values live only on the in-memory object; the class is hidden from navigation and cannot be
' created from the UI.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
''' <exclude />
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
Public Class GLRowsDivide
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub

    <NonPersistent()>
    Public Property AmountPercent As Double
    <NonPersistent()>
    Public Property AmountDEV As Double
    <NonPersistent()>
    Public Property AmountHUF As Double

End Class
