' LocalityLists is a persistent row holding a locality's short name, level, dimension texts, net
' area, area under 190 and a price counter. It belongs to an Apartments or an Offices object
' through two separate associations. The class is hidden from navigation and left out of the New
' action. Its OnSaving override adds nothing beyond the base behaviour.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class LocalityLists
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
    End Sub

    ''' <summary>
    ''' This is the reference side of the Apartments-LocalityLists association. The class itself
    ''' does not require exactly one of Apartments and Offices to be set.
    ''' </summary>
    <Association("Apartments-LocalityLists", GetType(Apartments))>
    Public Property Apartments() As Apartments
        Get
            Return _Apartments
        End Get
        Set(value As Apartments)
            SetPropertyValue("Apartments", _Apartments, value)
        End Set
    End Property
    Dim _Apartments As Apartments

    ''' <summary>
    ''' This is the reference side of the Offices-LocalityLists association, independent of the
    ''' Apartments link above.
    ''' </summary>
    <Association("Offices-LocalityLists", GetType(Offices))>
    Public Property Offices() As Offices
        Get
            Return _Offices
        End Get
        Set(value As Offices)
            SetPropertyValue("Offices", _Offices, value)
        End Set
    End Property
    Dim _Offices As Offices

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _ShortName As String

    Public Property Level() As String
        Get
            Return _Level
        End Get
        Set(value As String)
            SetPropertyValue("Level", _Level, value)
        End Set
    End Property
    Dim _Level As String

    Public Property Dimensions() As String
        Get
            Return _Dimensions
        End Get
        Set(value As String)
            SetPropertyValue("Dimensions", _Dimensions, value)
        End Set
    End Property
    Dim _Dimensions As String

    Public Property DimensionsUnder190() As String
        Get
            Return _DimensionsUnder190
        End Get
        Set(value As String)
            SetPropertyValue("DimensionsUnder190", _DimensionsUnder190, value)
        End Set
    End Property
    Dim _DimensionsUnder190 As String

    Public Property AreaNetto() As Double
        Get
            Return _AreaNetto
        End Get
        Set(value As Double)
            SetPropertyValue("AreaNetto", _AreaNetto, value)
        End Set
    End Property
    Dim _AreaNetto As Double = 0.0

    Public Property AreaUnder190() As Double
        Get
            Return _AreaUnder190
        End Get
        Set(value As Double)
            SetPropertyValue("AreaUnder190", _AreaUnder190, value)
        End Set
    End Property
    Dim _AreaUnder190 As Double = 0.0

    ''' <summary>
    ''' The linked LocalityType supplies the short name and room count that describe this kind of
    ''' locality.
    ''' </summary>
    Public Property LocalityType() As LocalityType
        Get
            Return _LocalityType
        End Get
        Set(value As LocalityType)
            SetPropertyValue("LocalityType", _LocalityType, value)
        End Set
    End Property
    Dim _LocalityType As LocalityType

    Public Property PriceCounter() As Double
        Get
            Return _PriceCounter
        End Get
        Set(value As Double)
            SetPropertyValue("PriceCounter", _PriceCounter, value)
        End Set
    End Property
    ''' <summary>
    ''' New rows start with a price counter of 1.0 and both areas at 0.0. Loaded rows get their
    ''' stored values instead.
    ''' </summary>
    Dim _PriceCounter As Double = 1.0

End Class
