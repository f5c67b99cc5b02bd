Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent>
Public Class GLBankPrepareName
    Inherits BaseObject
    ''' <summary>
    ''' Called on load as well, so it must stay free of initialization logic.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.
        ' As an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code. 
    End Sub
    Private _BankPrepareName As String
    Public Property BankPrepareName As String
        Get
            Return _BankPrepareName
        End Get
        Set(Value As String)
            ' SetPropertyValue raises the change notification the views bind to; assigning the
            ' field directly would skip it.
            SetPropertyValue("BankPrepareName", _BankPrepareName, Value)
        End Set
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property GLBankPrepareNameGroup As XPCollection(Of GLBankPrepareNameGroup)
        Get
            ' Each read builds a new, unfiltered collection over the whole view, listing every
            ' prepare name rather than ones tied to this object.
            Return New XPCollection(Of GLBankPrepareNameGroup)(Session)
        End Get
    End Property
End Class
