' Two helper classes for a product finder. ProductFinderInfo is a persistent pair of a property
' name and a text, where the name is shown in bold and the text has unlimited length.
' ProductFinderVariable is non-persistent. It holds a hidden MasterKey Guid and a hidden product
' reference, and the product reference drives a lookup of that product's ProductSelect rows.
' Neither class is offered in navigation or in the New action.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
<Appearance("Set PropertyName Font style", TargetItems:="PropertyName",
    AppearanceItemType:="ViewItem", FontStyle:=System.Drawing.FontStyle.Bold)> _
Public Class ProductFinderInfo
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _PropertyName As String
    Public Property PropertyName() As String
        Get
            Return _PropertyName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PropertyName", _PropertyName, value)
        End Set
    End Property

    Private _InfoString As String
    ''' <summary>
    ''' Size(-1) maps the column to unlimited text instead of XPO's default limited string length.
    ''' </summary>
    <Size(-1)> _
    Public Property InfoString() As String
        Get
            Return _InfoString
        End Get
        Set(ByVal value As String)
            SetPropertyValue("InfoString", _InfoString, value)
        End Set
    End Property

End Class

<DefaultClassOptions()> _
<NonPersistent()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class ProductFinderVariable
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _MasterKey As Guid
    <Browsable(False)>
    Public Property MasterKey() As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue("MasterKey", _MasterKey, value)
        End Set
    End Property

    Private _Products As Products
    ''' <summary>
    ''' ImmediatePostData pushes a changed product into the object at once, so views showing
    ''' ProductSelectOriginal can refresh without waiting for focus to leave the editor.
    ''' </summary>
    <ImmediatePostData()>
    <Browsable(False)>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ProductSelectOriginal() As XPCollection(Of ProductSelect)
        Get
            ' With no product there is nothing to match, so Nothing is returned rather than an
            ' empty collection.
            If Not Products Is Nothing Then
                ' A new collection is built on every read, filtered to ProductSelect rows whose
                ' Products equals the current product. Nothing is cached between reads.
                Return New XPCollection(Of ProductSelect)(Session, CriteriaOperator.Parse("Products=?", Products))
            Else
                Return Nothing
            End If

        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ProductSelectVariables() As XPCollection(Of ProductSelect)
        Get
            ' No criterion is given, so this collection covers every stored ProductSelect
            ' reachable through the session, and it is also rebuilt on each read.
            Return New XPCollection(Of ProductSelect)(Session)
        End Get
    End Property

End Class
