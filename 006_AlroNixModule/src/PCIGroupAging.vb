' Defines a persistent XPO record holding one row of aging figures: customer and partner
' references, several dates, account amounts split into normal and hold parts, balances, and eight
' paired amount buckets running from F01_EXPIRED to F08_6PLUSYEAR, each with a HUF and a DEV
' variant. Every property is a plain backing field wrapped by SetPropertyValue, so each assignment
' raises change notification and marks the object modified in its Session, and the values are
' written when that session commits. No member computes, validates or links these figures. Callers
' fill them in, and the class only stores and exposes them.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' DefaultClassOptions opts the class into XAF's default UI, and the next two attributes narrow
''' that: CreatableItem(False) keeps it out of the New-object menu, and NavigationItem(False) keeps
''' it out of the navigation tree. DeferredDeletion(False) makes XPO delete rows physically instead
''' of flagging them as deleted.
''' </summary>
<DefaultClassOptions> _
<CreatableItem(False)> _
<NavigationItem(False)> _
<DeferredDeletion(False)> _
Public Class PCIGroupAging
	Inherits BaseObject

#Region "Properties"


    ''' <summary>
    ''' The string passed to SetPropertyValue must match the property name exactly, because XPO uses
    ''' it for change notification and persistence. Renaming a property without updating its string
    ''' silently breaks change tracking for it.
    ''' </summary>
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' This setter and most others use the generic overload of SetPropertyValue. It behaves the
    ''' same as the untyped call used for CustomersFrom and ConnectInfo.
    ''' </summary>
    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property


    Private _PartnerType As ePartnerType
    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property

    ''' <summary>
    ''' There is no Size attribute, so XPO maps this column to its default string length. Longer
    ''' text would need a Size attribute and a schema update.
    ''' </summary>
    Private _ConnectInfo As String
    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property

    ''' <summary>
    ''' The DateTime fields have no initializer, so a new object holds DateTime.MinValue in each one
    ''' until a caller assigns a real date. Code reading these dates should treat that value as "not
    ''' set".
    ''' </summary>
    Private _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _DateCreated As DateTime
    Public Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateCreated", _DateCreated, value)
        End Set
    End Property

    Private _DatePayment As DateTime
    Public Property DatePayment() As DateTime
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DatePayment", _DatePayment, value)
        End Set
    End Property

    ''' <summary>
    ''' The Double fields start at 0 through their initializers, so a new record reads as all-zero
    ''' until populated. When an existing row is loaded, XPO overwrites these defaults with the
    ''' stored values.
    ''' </summary>
    Private _AmountHUF_Account As Double = 0
    Public Property AmountHUF_Account() As Double
        Get
            Return _AmountHUF_Account
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF_Account", _AmountHUF_Account, value)
        End Set
    End Property

    Private _AmountDEV_Account As Double = 0
    Public Property AmountDEV_Account() As Double
        Get
            Return _AmountDEV_Account
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV_Account", _AmountDEV_Account, value)
        End Set
    End Property

    ''' <summary>
    ''' The Normal and Hold amounts are stored independently of AmountHUF_Account and
    ''' AmountDEV_Account. Nothing here checks that the parts add up to the account totals. For
    ''' example, setting Normal to 100 and Hold to 20 leaves the account amount at whatever was last
    ''' assigned.
    ''' </summary>
    Private _AmountHUF_Account_Normal As Double = 0
    Public Property AmountHUF_Account_Normal() As Double
        Get
            Return _AmountHUF_Account_Normal
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF_Account_Normal", _AmountHUF_Account_Normal, value)
        End Set
    End Property

    Private _AmountDEV_Account_Normal As Double = 0
    Public Property AmountDEV_Account_Normal() As Double
        Get
            Return _AmountDEV_Account_Normal
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV_Account_Normal", _AmountDEV_Account_Normal, value)
        End Set
    End Property

    Private _AmountHUF_Account_Hold As Double = 0
    Public Property AmountHUF_Account_Hold() As Double
        Get
            Return _AmountHUF_Account_Hold
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF_Account_Hold", _AmountHUF_Account_Hold, value)
        End Set
    End Property


    Private _AmountDEV_Account_Hold As Double = 0
    Public Property AmountDEV_Account_Hold() As Double
        Get
            Return _AmountDEV_Account_Hold
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV_Account_Hold", _AmountDEV_Account_Hold, value)
        End Set
    End Property

    ''' <summary>
    ''' The balances are stored values, not derived ones. Changing any account amount does not
    ''' recompute them, so the caller must set them together to keep a row consistent.
    ''' </summary>
    Private _BallanceHUF As Double = 0
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property


    Private _BallanceDEV As Double = 0
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property


    ''' <summary>
    ''' This reference and the other object-typed properties are assigned through SetPropertyValue
    ''' like the scalars. No association attribute or collection is declared, and none are declared
    ''' in the Collections region either.
    ''' </summary>
    Private _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Private _PCIGroup As PCIGroup
    Public Property PCIGroup() As PCIGroup
        Get
            Return _PCIGroup
        End Get
        Set(ByVal value As PCIGroup)
            SetPropertyValue(Of PCIGroup)("PCIGroup", _PCIGroup, value)
        End Set
    End Property

    ''' <summary>
    ''' IsExpired is a separate stored flag. It is not derived from the dates or from F01_EXPIREDHUF
    ''' and F01_EXPIREDDEV, so it can disagree with them unless the caller keeps them in step.
    ''' </summary>
    Private _IsExpired As Boolean
    Public Property IsExpired() As Boolean
        Get
            Return _IsExpired
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsExpired", _IsExpired, value)
        End Set
    End Property

    ''' <summary>
    ''' The F01 to F08 properties are eight bucket pairs whose numeric prefixes fix their column
    ''' order. Each bucket has a HUF and a DEV figure, and both start at 0.
    ''' </summary>
    Private _F01_EXPIREDHUF As Double = 0
    Public Property F01_EXPIREDHUF() As Double
        Get
            Return _F01_EXPIREDHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F01_EXPIREDHUF", _F01_EXPIREDHUF, value)
        End Set
    End Property

    Private _F01_EXPIREDDEV As Double = 0
    Public Property F01_EXPIREDDEV() As Double
        Get
            Return _F01_EXPIREDDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F01_EXPIREDDEV", _F01_EXPIREDDEV, value)
        End Set
    End Property

    Private _F02_30HUF As Double = 0
    Public Property F02_30HUF() As Double
        Get
            Return _F02_30HUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F02_30HUF", _F02_30HUF, value)
        End Set
    End Property

    Private _F02_30DEV As Double = 0
    Public Property F02_30DEV() As Double
        Get
            Return _F02_30DEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F02_30DEV", _F02_30DEV, value)
        End Set
    End Property

    Private _F03_90HUF As Double = 0
    Public Property F03_90HUF() As Double
        Get
            Return _F03_90HUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F03_90HUF", _F03_90HUF, value)
        End Set
    End Property

    Private _F03_90DEV As Double = 0
    Public Property F03_90DEV() As Double
        Get
            Return _F03_90DEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F03_90DEV", _F03_90DEV, value)
        End Set
    End Property


    Private _F04_1YEARHUF As Double = 0
    Public Property F04_1YEARHUF() As Double
        Get
            Return _F04_1YEARHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F04_1YEARHUF", _F04_1YEARHUF, value)
        End Set
    End Property

    Private _F04_1YEARDEV As Double = 0
    Public Property F04_1YEARDEV() As Double
        Get
            Return _F04_1YEARDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F04_1YEARDEV", _F04_1YEARDEV, value)
        End Set
    End Property


    Private _F05_2YEARHUF As Double = 0
    Public Property F05_2YEARHUF() As Double
        Get
            Return _F05_2YEARHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F05_2YEARHUF", _F05_2YEARHUF, value)
        End Set
    End Property

    Private _F05_2YEARDEV As Double = 0
    Public Property F05_2YEARDEV() As Double
        Get
            Return _F05_2YEARDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F05_2YEARDEV", _F05_2YEARDEV, value)
        End Set
    End Property

    Private _F06_3YEARHUF As Double = 0
    Public Property F06_3YEARHUF() As Double
        Get
            Return _F06_3YEARHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F06_3YEARHUF", _F06_3YEARHUF, value)
        End Set
    End Property

    Private _F06_3YEARDEV As Double = 0
    Public Property F06_3YEARDEV() As Double
        Get
            Return _F06_3YEARDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F06_3YEARDEV", _F06_3YEARDEV, value)
        End Set
    End Property

    Private _F07_6YEARHUF As Double = 0
    Public Property F07_6YEARHUF() As Double
        Get
            Return _F07_6YEARHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F07_6YEARHUF", _F07_6YEARHUF, value)
        End Set
    End Property

    Private _F07_6YEARDEV As Double = 0
    Public Property F07_6YEARDEV() As Double
        Get
            Return _F07_6YEARDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F07_6YEARDEV", _F07_6YEARDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' F08_6PLUSYEAR is the last bucket pair. Adding a further bucket means adding both a HUF and a
    ''' DEV property, each with a matching name string in its setter.
    ''' </summary>
    Private _F08_6PLUSYEARHUF As Double = 0
    Public Property F08_6PLUSYEARHUF() As Double
        Get
            Return _F08_6PLUSYEARHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F08_6PLUSYEARHUF", _F08_6PLUSYEARHUF, value)
        End Set
    End Property

    Private _F08_6PLUSYEARDEV As Double = 0
    Public Property F08_6PLUSYEARDEV() As Double
        Get
            Return _F08_6PLUSYEARDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F08_6PLUSYEARDEV", _F08_6PLUSYEARDEV, value)
        End Set
    End Property

#End Region


#Region "Collections"

#End Region


#Region "Methods"
    ''' <summary>
    ''' XPO needs this Session constructor both to create new instances and to materialize rows it
    ''' loads. Removing it or changing its signature stops the class from being loaded or created
    ''' through a session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO calls AfterConstruction only for newly created objects, not for loaded ones. Defaults
    ''' that depend on the session, such as assigning a reference, belong here after the base call.
    ''' At present it adds nothing beyond the base behaviour.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#End Region

End Class
