' Non-persistent popup model that collects a product, a presentation year and an area in a detail
' view. Values start at the language defaults (Nothing, 0 and 0.0) and none of them is validated
' here, so the code reading the popup has to check them.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), DevExpress.Xpo.NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetPresentation_New_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    ''' <summary>
    ''' Int64 with no range check, so 0 or a negative year is kept exactly as entered.
    ''' </summary>
    Private _PresentationYear As Int64
    Public Property PresentationYear() As Int64
        Get
            Return _PresentationYear
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("PresentationYear", _PresentationYear, value)
        End Set
    End Property

    Private _Area As Double
    Public Property Area() As Double
        Get
            Return _Area
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Area", _Area, value)
        End Set
    End Property


End Class
