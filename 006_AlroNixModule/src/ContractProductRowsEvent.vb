' Persistent record of an event between two ContractProductRows, one referenced as the incoming
' row and one as the outgoing row, with an execution date and a separate quantity for each side.
' On its first save it stamps the creation time from GeneralFunction.GetSQLTime and the current
' security user. The class attributes hide it from navigation and from the new-object menus.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class ContractProductRowsEvent
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' In this method you can initialize the properties of a newly created persistent object.
    End Sub


#Region "Variable"

#End Region
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only until the object is first committed, so later saves keep the
        ' original stamp.
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is fetched again by key so that the stored reference is a User from
            ' this object's own Session, as XPO requires for references.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub
#Region "Property"

    Private _ContractProductRowsIn As ContractProductRows
    Public Property ContractProductRowsIn() As ContractProductRows
        Get
            Return _ContractProductRowsIn
        End Get
        Set(ByVal Value As ContractProductRows)
            ' SetPropertyValue raises the change notification and marks the object modified, so
            ' the new value is persisted on the next commit.
            SetPropertyValue(Of ContractProductRows)("ContractProductRowsIn", _ContractProductRowsIn, Value)
        End Set
    End Property

    Private _ContractProductRowsOut As ContractProductRows
    Public Property ContractProductRowsOut() As ContractProductRows
        Get
            Return _ContractProductRowsOut
        End Get
        Set(ByVal Value As ContractProductRows)
            SetPropertyValue(Of ContractProductRows)("ContractProductRowsOut", _ContractProductRowsOut, Value)
        End Set
    End Property

    ''' <summary>
    ''' Set by callers; unlike ObjectCreated, nothing stamps it on save.
    ''' </summary>
    Private _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal Value As DateTime)
            SetPropertyValue(Of DateTime)("DateExecution", _DateExecution, Value)
        End Set
    End Property


    Private _ObjectCreated As DateTime
    ''' <summary>
    ''' Not copied when the object is cloned, so a clone gets its own stamp on its first save.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal Value As DateTime)
            SetPropertyValue(Of DateTime)("ObjectCreated", _ObjectCreated, Value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal Value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, Value)
        End Set
    End Property


    ''' <summary>
    ''' Stored independently; nothing here keeps these quantities in step with the referenced rows.
    ''' </summary>
    Private _QTT_Out As Double
    Public Property QTT_Out() As Double
        Get
            Return _QTT_Out
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("QTT_Out", _QTT_Out, Value)
        End Set
    End Property

    Private _QTT_In As Double
    Public Property QTT_In() As Double
        Get
            Return _QTT_In
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("QTT_In", _QTT_In, Value)
        End Set
    End Property

#End Region

End Class
