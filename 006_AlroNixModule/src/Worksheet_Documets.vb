' Attaches a stored document file to a WorkSheet_Header, recording when and by whom the attachment
' was made. The header link is an XPO association, while the file is a plain reference to a
' DocumentFileData object. OnSaving fills the creation time and user only while the record is
' still new, so later edits leave them unchanged.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC

<DefaultClassOptions>
<CreatableItem(False)>
<NavigationItem(False)>
Public Class Worksheet_Documets
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _WorkSheet_Header As WorkSheet_Header
    ''' <summary>
    ''' This name must match the header's collection end exactly, including its unusual word order
    ''' and spelling.
    ''' </summary>
    <Association("Worksheet_Documets-WorkSheet_Header")>
    Public Property WorkSheet_Header As WorkSheet_Header
        Get
            Return _WorkSheet_Header
        End Get
        Set(value As WorkSheet_Header)
            SetPropertyValue(Of WorkSheet_Header)(NameOf(WorkSheet_Header), _WorkSheet_Header, value)
        End Set
    End Property

    Private _DocumentFileData As DocumentFileData
    Public Property DocumentFileData As DocumentFileData
        Get
            Return _DocumentFileData
        End Get
        Set(value As DocumentFileData)
            SetPropertyValue(Of DocumentFileData)(NameOf(DocumentFileData), _DocumentFileData, value)
        End Set
    End Property
    Private _ObjectCreated As Date
    ''' <summary>
    ''' Skipped by cloning, so a cloned attachment is stamped afresh on its own first save.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)(NameOf(ObjectCreated), _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable>
    Public Property UserCreated As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)(NameOf(UserCreated), _UserCreated, value)
        End Set
    End Property
    ''' <summary>
    ''' Both stamps are written only before the first commit, while IsNewObject is still true.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user's key is resolved in this session, since assigning an object from
            ' another session would throw.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

End Class
