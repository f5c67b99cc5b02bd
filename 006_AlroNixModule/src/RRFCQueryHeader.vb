' Defines a persistent header record for an RRFC query that holds a required CustomersFrom
' reference and short name, plus creation audit fields. OnSaving fills the audit fields once,
' while the object is still new. The header owns a one-to-many collection of RRFCQueryRows through
' a named XPO association. The class is kept out of navigation and cannot be created directly from
' the UI.
#Region "Imports"
Imports System
Imports System.ComponentModel

Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.BaseImpl
#End Region

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class RRFCQueryHeader
    Inherits BaseObject

    Private _CustomersFrom As CustomersFrom
    Private _ShortName As String
    Private _ObjectCreated As DateTime
    Private _UserCreated As User

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' OnSaving runs on every save, so this guard limits the stamping to the first save and
        ' later edits keep the original creation time and user.
        If (Not (Session.IsNewObject(Me))) Then Return

        ' The timestamp comes from GeneralFunction.GetSQLTime, which is given the session, rather
        ' than from the local clock.
        ObjectCreated = GeneralFunction.GetSQLTime(Session)

        ' The current security user is looked up by key inside this object's own session, so the
        ' stored reference belongs to the same session as the header, as XPO requires for object
        ' references.
        UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
    End Sub

#Region "Properties"

    ''' <summary>
    ''' This rule is checked in the Save context, so a header cannot be saved while CustomersFrom is
    ''' empty.
    ''' </summary>
    <RuleRequiredField("RRFCQueryHeader-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom As CustomersFrom
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
        Get
            Return _CustomersFrom
        End Get
    End Property

    <RuleRequiredField("RRFCQueryHeader-ShortName", DefaultContexts.Save)>
    Public Property ShortName As String
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
        Get
            Return _ShortName
        End Get
    End Property

    ''' <summary>
    ''' NonCloneable keeps a cloned header from copying these audit values, so the copy is stamped
    ''' afresh on its own first save.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated As DateTime
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
        Get
            Return _ObjectCreated
        End Get
    End Property

    <NonCloneable>
    Public Property UserCreated As User
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
        Get
            Return _UserCreated
        End Get
    End Property
#End Region

#Region "Associations"

    ''' <summary>
    ''' XPO pairs both ends of the relationship by this association name, so it must match the name
    ''' on RRFCQueryRows.RRFCQueryHeader exactly.
    ''' </summary>
    <Association("RRFCQueryHeader-RRFCQueryRows", GetType(RRFCQueryRows)), VisibleInListView(False)>
    Public ReadOnly Property RRFCQueryRows As XPCollection(Of RRFCQueryRows)
        Get
            Return GetCollection(Of RRFCQueryRows)("RRFCQueryRows")
        End Get
    End Property
#End Region
End Class
