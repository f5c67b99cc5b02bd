' Persistent lookup record for installation types. It appears under the BusinessStocks navigation
' group but is left out of the New action's creatable-item list. Each record can reference a
' CustomersFrom and a NumberGenerator, and it carries a short name and a virtual flag. On its
' first save, OnSaving stamps the creation time and the creating user. Two appearance rules use
' the criterion 1=1, which always matches, so both stamp fields are disabled in every view and
' users can only read them.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.ConditionalAppearance

<Appearance("Disable InstallationType-ObjectCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="ObjectCreated", Enabled:=False)> _
<Appearance("Disable InstallationType-UserCreated", AppearanceItemType.ViewItem, "1=1", TargetItems:="UserCreated", Enabled:=False)> _
<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem("BusinessStocks")> _
Public Class InstallationType
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overloads Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only before the first commit, so the stamps are written once and
        ' later saves leave them unchanged.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' CurrentUser is fetched again by key through this object's Session because XPO does
            ' not accept references to objects loaded in a different session.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal Value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, Value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    ''' <summary>
    ''' NonCloneable stops a copy from inheriting the original's creator and creation time; the copy
    ''' is a new object and gets its own stamps when it is first saved.
    ''' </summary>
    <NonCloneable()> _
    Public Property UserCreated As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal Value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, Value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable()> _
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal Value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, Value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, Value)
        End Set
    End Property
    Private _IsVirtual As Boolean = False
    Public Property IsVirtual() As Boolean
        Get
            IsVirtual = _IsVirtual
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("IsVirtual", _IsVirtual, Value)
        End Set
    End Property
End Class
