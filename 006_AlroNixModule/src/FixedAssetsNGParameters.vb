' A persistent settings record that ties one CustomersFrom to six NumberGenerator references, one
' for each kind of fixed-asset document named by the property suffixes. Every setter goes through
' SetPropertyValue, so XPO tracks the change and raises property-changed notification.
' AfterConstruction adds nothing, so a new record starts with all seven references empty until
' they are assigned. The record is hidden from navigation and cannot be created from the UI.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class FixedAssetsNGParameters
    Inherits BaseObject

#Region "Constructor"

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' The CustomersFrom these settings belong to. It stays Nothing on a new record, because no
    ''' default is set anywhere in this class.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' Each NumberGenerator property is an independent reference. The same generator object may be
    ''' assigned to several of them, since nothing here checks for duplicates.
    ''' </summary>
    Private _NumberGenerator_UniqueObjects As NumberGenerator
    Public Property NumberGenerator_UniqueObjects As NumberGenerator
        Get
            Return _NumberGenerator_UniqueObjects
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_UniqueObjects", _NumberGenerator_UniqueObjects, value)
        End Set
    End Property

    Private _NumberGenerator_Activation As NumberGenerator
    Public Property NumberGenerator_Activation As NumberGenerator
        Get
            Return _NumberGenerator_Activation
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_Activation", _NumberGenerator_Activation, value)
        End Set
    End Property

    ''' <summary>
    ''' The name Decrepation is kept exactly as spelled. The string passed to SetPropertyValue must
    ''' match the property name for change notification and persistence to line up.
    ''' </summary>
    Private _NumberGenerator_Decrepation As NumberGenerator
    Public Property NumberGenerator_Decrepation As NumberGenerator
        Get
            Return _NumberGenerator_Decrepation
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_Decrepation", _NumberGenerator_Decrepation, value)
        End Set
    End Property

    Private _NumberGenerator_Sold As NumberGenerator
    Public Property NumberGenerator_Sold As NumberGenerator
        Get
            Return _NumberGenerator_Sold
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_Sold", _NumberGenerator_Sold, value)
        End Set
    End Property

    Private _NumberGenerator_InventoryShortage As NumberGenerator
    Public Property NumberGenerator_InventoryShortage As NumberGenerator
        Get
            Return _NumberGenerator_InventoryShortage
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_InventoryShortage", _NumberGenerator_InventoryShortage, value)
        End Set
    End Property

    Private _NumberGenerator_Disposal As NumberGenerator
    Public Property NumberGenerator_Disposal As NumberGenerator
        Get
            Return _NumberGenerator_Disposal
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator_Disposal", _NumberGenerator_Disposal, value)
        End Set
    End Property

#End Region
End Class
