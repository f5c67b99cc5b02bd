' Persistent XPO record, hidden from navigation and not creatable from the UI, that holds a
' free-text cause of refusal and an eDeliveryType return type. Both setters go through
' SetPropertyValue, so the session tracks each change.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class DocumentSentBackView
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _CauseOfRefuse As String
    ''' <summary>
    ''' This rule is enforced only when validation runs in the DocumentSendBack_Context context, so
    ''' saves in other contexts may leave the cause empty.
    ''' </summary>
    <RuleRequiredField("DocumentSentBackView-CauseOfRefuse", "DocumentSendBack_Context")>
    Public Property CauseOfRefuse() As String
        Get
            Return _CauseOfRefuse
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("CauseOfRefuse", _CauseOfRefuse, value)
        End Set
    End Property

    Private _ReturnType As eDeliveryType
    Public Property ReturnType() As eDeliveryType
        Get
            Return _ReturnType
        End Get
        Set(ByVal value As eDeliveryType)
            SetPropertyValue(Of eDeliveryType)("ReturnType", _ReturnType, value)
        End Set
    End Property
End Class
