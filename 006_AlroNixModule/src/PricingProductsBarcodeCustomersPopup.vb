' A non-persistent object that offers the stored Customers and Products as collections, plus two
' dates. Nothing in it is ever saved, and the class holds no logic beyond building those
' collections.
Imports Microsoft.VisualBasic

Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent()> _
Public Class PricingProductsBarcodeCustomersPopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Each read builds a new, unfiltered XPCollection over this object's session. Two reads
    ''' therefore return different collection objects over all stored Customers records.
    ''' </summary>
    Public ReadOnly Property Customers() As XPCollection(Of Customers)
        Get
            Return New XPCollection(Of Customers)(Session)

        End Get
    End Property

    Public ReadOnly Property Products() As XPCollection(Of Products)
        Get
            Return New XPCollection(Of Products)(Session)

        End Get
    End Property

    ''' <summary>
    ''' These auto-implemented properties bypass SetPropertyValue, so changing them raises no
    ''' property-change notification.
    ''' </summary>
    Public Property ExpirationDate As Date

    Public Property ActualDate As Date

End Class
