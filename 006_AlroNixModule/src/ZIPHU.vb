' Persistent row of table ZIPHU mapped through XPLiteObject, so it has no Oid and ID is its own
' key. It is hidden from navigation and the New menu, and the Appearance rule's criteria 1=1 is
' always true, so the ID editor stays disabled.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.ExpressApp.Kpi
Imports DevExpress.Utils
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
<Persistent("ZIPHU")> _
<Appearance("ZIPHU - Disable ID all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="ID", Enabled:=False)>
Public Class ZIPHU
    Inherits XPLiteObject ' FYI XPLiteObject already implements IXafBaseObject 

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    ''' <summary>
    ''' Key without AutoGenerate, so each ID must be supplied with the data.
    ''' </summary>
    <Key()>
    Public Property ID() As Long
    Public Property Zip() As String
    Public Property City() As String
    Public Property County() As String

End Class
