' Non-persistent popup model with a single eAPCStatus value for a user to pick; being an enum, it
' starts at the enum's zero value instead of empty, and nothing is stored.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions, DevExpress.Xpo.NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetHeaderSetAPCStatus_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _APCStatus As eAPCStatus
    Public Property APCStatus() As eAPCStatus
        Get
            Return _APCStatus
        End Get
        Set(ByVal value As eAPCStatus)
            SetPropertyValue("APCStatus", _APCStatus, value)
        End Set
    End Property

End Class
