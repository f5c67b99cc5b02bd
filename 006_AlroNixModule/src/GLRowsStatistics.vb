' Persistent XPO record that stores a Guid key and optional links to one RegistryHeader and one
' InvoiceHeader. Every setter goes through SetPropertyValue, so the session sees the change and
' saves it on commit. The class attributes hide it from navigation and from the New menu.
' DeferredDeletion(False) makes a delete remove the row instead of marking it.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Metadata
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Security

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<DeferredDeletion(False)> _
Public Class GLRowsStatistics
    Inherits BaseObject

    Private _MasterKey As Guid
    Private _RegistryHeader As RegistryHeader
    Private _InvoiceHeader As InvoiceHeader

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Browsable(False) hides it from the UI. It is a plain stored Guid, not a reference, so XPO
    ''' checks nothing about what it points to.
    ''' </summary>
    <Browsable(False)> _
    Public Property MasterKey() As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue(Of Guid)("MasterKey", _MasterKey, value)
        End Set
    End Property

    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property

    Public Property InvoiceHeader() As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue(Of InvoiceHeader)("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property

End Class
