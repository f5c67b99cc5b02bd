' Non-persistent popup that carries a StorageInRows record and a maximum quantity for a split. An
' always-true appearance rule hides the row in every view, so code must set it before the popup is
' shown.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent()>
<Appearance("StorageInRows_Split_PopUp - HIde StorageInRows all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="StorageInRows", Visibility:=ViewItemVisibility.Hide)>
Public Class StorageInRows_Split_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _QTT_Max As Double
    ''' <summary>
    ''' The limit starts at 0 until code sets it, so a popup shown without setting it offers a zero
    ''' maximum.
    ''' </summary>
    Public Property QTT_Max() As Double
        Get
            Return _QTT_Max
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT_Max", _QTT_Max, value)
        End Set
    End Property

    Private _StorageInRows As StorageInRows
    Public Property StorageInRows() As StorageInRows
        Get
            Return _StorageInRows
        End Get
        Set(value As StorageInRows)
            SetPropertyValue(Of StorageInRows)("StorageInRows", _StorageInRows, value)
        End Set
    End Property


End Class
