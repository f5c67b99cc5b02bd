Imports System
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' Non-persistent: there is no table behind it, and instances live only in memory as rows of a
''' popup list.
''' </summary>
<DefaultClassOptions(), CreatableItem(False), NavigationItem(False), NonPersistent()>
Public Class HRPErsonTask_ViewList_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
    Private _IDName As String
    Public Property IDName As String
        Get
            Return _IDName
        End Get
        Set(value As String)
            ' SetPropertyValue raises a change notification, so editors bound to IDName refresh. A
            ' plain field assignment would not.
            SetPropertyValue(Of String)("IDName", _IDName, value)
        End Set
    End Property

    Private _IDCaption As String
    Public Property IDCaption As String
        Get
            Return _IDCaption
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("IDCaption", _IDCaption, value)
        End Set
    End Property
End Class
