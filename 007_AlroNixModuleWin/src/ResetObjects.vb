' Declares a persistent XPO object, listed in the UI under the "SQL Imports" navigation group,
' that holds two selections: a Type and a CustomersFrom value.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model

<DefaultClassOptions()> _
<NavigationItem("SQL Imports")> _
Public Class ResetObjects
    Inherits BaseObject
    ''' <summary>
    ''' The session is passed to BaseObject, which uses it to load and save this object.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Stored through SetPropertyValue like CustomersFrom, so XPO tracks changes to both
    ''' selections on this object.
    ''' </summary>
    Dim _ObjectType As Type
    Public Property ObjectType() As Type
        Get
            Return _ObjectType
        End Get
        Set(ByVal value As Type)
            ' The name string must match the property name exactly, or change notifications report
            ' the wrong property.
            SetPropertyValue("ObjectType", _ObjectType, value)
        End Set
    End Property

    Dim _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

End Class
