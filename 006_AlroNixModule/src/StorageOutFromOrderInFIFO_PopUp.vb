' Holds a product choice and a full quantity entered in a dialog, and lists the StorageInRows of
' the chosen product next to them. The object is non-persistent and hidden from navigation and
' creation. The list depends only on Products, so it changes whenever the product does.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions, CreatableItem(False), NonPersistent(), NavigationItem(False)>
Public Class StorageOutFromOrderInFIFO_PopUp
    Inherits BaseObject
    ' Inherits BaseObject' in v15.1.4+
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ' Fields...
    Private _Products As Products
    ''' <summary>
    ''' ImmediatePostData commits the product at once, so StorageInRows is re-read for the new
    ''' choice without leaving the editor.
    ''' </summary>
    <ImmediatePostData()>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property
    Private _QTT_Full As Double
    Public Property QTT_Full() As Double
        Get
            Return _QTT_Full
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("QTT_Full", _QTT_Full, value)
        End Set
    End Property
    ''' <summary>
    ''' Builds a new collection on every read, filtered by a parameterized Products=? criterion
    ''' bound to the current product. Returns Nothing while no product is selected.
    ''' </summary>
    Public ReadOnly Property StorageInRows As XPCollection(Of StorageInRows)
        Get
            If Not Products Is Nothing Then
                Return New XPCollection(Of StorageInRows)(Session, CriteriaOperator.Parse("Products=?", Products))
            End If

            Return Nothing
        End Get
    End Property

End Class
