' Stores the products chosen in the product finder. Each row holds one product, its quantity and a
' free description, and belongs to a finder only through the MasterKey value copied from it. Every
' setter goes through SetPropertyValue, so XPO tracks the change and raises change notifications.
Imports System
Imports System.ComponentModel

Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC

<NavigationItem(False)> _
<CreatableItem(False)> _
<DefaultClassOptions()> _
Public Class ProductSelected
    Inherits BaseObject
    Private _MasterKey As Guid
    Private _Products As Products
    Private _QTT As Double
    Private _Description As String
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Hidden from the UI. It stores the owning finder's MasterKey as a plain Guid rather than an
    ''' association, so nothing checks that a matching finder exists.
    ''' </summary>
    <Browsable(False)>
    Public Property MasterKey As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue(Of Guid)("MasterKey", _MasterKey, value)
        End Set
    End Property
    Public Property Products As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property
    ''' <summary>
    ''' Stored as a Double. The finder controller starts new rows at 1 and adds 1 each time the same
    ''' product is added again.
    ''' </summary>
    Public Property QTT As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
End Class
