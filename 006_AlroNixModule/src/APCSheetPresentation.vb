' Defines a persistent XPO row attached to one APCSheetHeader that links a Products record to a
' presentation year and an area, ordered by a row index. Each property writes through
' SetPropertyValue, so the owning session records the change and commits it with the header.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering

<DefaultClassOptions>
<NavigationItem(False)><CreatableItem(False)>
Public Class APCSheetPresentation
    Inherits BaseObject

    Sub   New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Place here your initialization code.
    End Sub
    ''' <summary>
    ''' Pairs with the APCSheetHeader-APCSheetPresentation collection on the header, and is hidden
    ''' in list views because the rows are shown inside the header.
    ''' </summary>
    <Association("APCSheetHeader-APCSheetPresentation", GetType(APCSheetHeader)), VisibleInListView(False)>
    Public Property APCSheetHeader() As APCSheetHeader
        Get
            Return _APCSheetHeader
        End Get
        Set(ByVal Value As APCSheetHeader)
            SetPropertyValue("APCSheetHeader", _APCSheetHeader, Value)
        End Set
    End Property
    Private _APCSheetHeader As APCSheetHeader
    Public Property RowIndex As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal Value As Long)
            SetPropertyValue("RowIndex", _RowIndex, Value)
        End Set
    End Property
    Private _RowIndex As Long

    ''' <summary>
    ''' This is a plain reference with no Association attribute, so Products gets no collection of
    ''' these rows and XPO stores only a key to the chosen record.
    ''' </summary>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal Value As Products)
            SetPropertyValue("Products", _Products, Value)
        End Set
    End Property
    Private _Products As Products
    Public Property PresentationYear As Long
        Get
            Return _PresentationYear
        End Get
        Set(ByVal Value As Long)
            SetPropertyValue("PresentationYear", _PresentationYear, Value)
        End Set
    End Property
    Private _PresentationYear As Long
    Public Property Area As Double
        Get
            Return _Area
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue("Area", _Area, Value)
        End Set
    End Property
    Private _Area As Double
End Class
