' Non-persistent parameter object that collects a registry type, a customer bank account and a
' registry number. Because it is never stored, its values last only as long as the object is in
' use. Its setters still use SetPropertyValue, which raises change notifications for bound
' editors.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Hidden from navigation and the New action, so code creates it rather than users.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
<NonPersistent()> _
Public Class DeliveryNoteInToRegistry
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _RegistryType As RegistryType
    Public Property RegistryType() As RegistryType
        Get
            Return _RegistryType
        End Get
        Set(ByVal value As RegistryType)
            SetPropertyValue("RegistryType", _RegistryType, value)
        End Set
    End Property

    Private _F_CustomerBankAccounts As CustomerBankAccounts
    Public Property F_CustomerBankAccounts() As CustomerBankAccounts
        Get
            Return _F_CustomerBankAccounts
        End Get
        Set(ByVal value As CustomerBankAccounts)
            SetPropertyValue("F_CustomerBankAccounts", _F_CustomerBankAccounts, value)
        End Set
    End Property

    Private _RegistryNumber As String
    Public Property RegistryNumber() As String
        Get
            Return _RegistryNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RegistryNumber", _RegistryNumber, value)
        End Set
    End Property

End Class
