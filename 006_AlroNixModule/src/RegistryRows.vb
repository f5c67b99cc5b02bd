Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports System
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils

Imports DevExpress.ExpressApp.Xpo

''' <summary>
''' Rows are hidden from navigation and cannot be created from the New menu.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class RegistryRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If (Not IsLoading) Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' Or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub

    Private _RegistryHeader As RegistryHeader
    ''' <summary>
    ''' The association name must match the one on the RegistryHeader side, or XPO cannot pair
    ''' the two ends.
    ''' </summary>
    <Association("RegistryHeader-RegistryRows", GetType(RegistryHeader))>
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom
    'Contatto
    Private _Contacts As Contacts

End Class
