' Non-persistent pop-up data holding a creation timestamp and a note of unlimited length. The
' timestamp is filled once, when a new object is constructed, from GetSQLTime on the object's own
' session.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports System
Imports DevExpress.Persistent.Validation

''' <summary>
''' The appearance rule's criterion 1=1 is true for every object, so the OrderInHeader item is
''' always given Show visibility.
''' </summary>
<DefaultClassOptions, NonPersistent, NavigationItem(False), CreatableItem(False)>
<Appearance("Hide OrderInHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="OrderInHeader", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Show)>
Public Class OrderInAcknowledgementPopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()


        DateCreated = GetSQLTime(Me.Session)

    End Sub

    Private _DateCreated As DateTime
    Public Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            _DateCreated = value
        End Set
    End Property


    Private _NoteHeader As String
    <Size(SizeAttribute.Unlimited)>
    Public Property NoteHeader() As String
        Get
            Return _NoteHeader
        End Get
        Set(ByVal value As String)
            _NoteHeader = value
        End Set
    End Property

End Class
