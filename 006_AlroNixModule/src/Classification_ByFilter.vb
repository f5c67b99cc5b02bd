' Three persistent lookup classes of identical shape, each holding only a ShortName, which
' DefaultProperty makes its display text. NavigationItem(False) and CreatableItem(False) keep them
' out of the navigation and the New menu, so their records are reached only through other views or
' code.
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel


''' <summary>
''' ClassificationByPersonal and ClassificationByProduct repeat these four attributes, the
''' constructor and the ShortName property unchanged; only the class name differs.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DefaultProperty("ShortName")>
Public Class ClassificationByMoney
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            ' SetPropertyValue stores the value and raises the XPO change notification, which
            ' marks the object modified so the new ShortName is written on commit; assigning
            ' _ShortName directly would skip that.
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property
End Class

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DefaultProperty("ShortName")>
Public Class ClassificationByPersonal
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property
End Class

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DefaultProperty("ShortName")>
Public Class ClassificationByProduct
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property
End Class
