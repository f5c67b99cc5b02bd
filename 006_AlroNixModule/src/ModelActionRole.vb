Imports System

Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports sImage = System.Drawing.Image

' Because the architecture of the persistent classes match the database design and could be easily exposed,
' these classes contain a minimum business logic essential for normal operation. 
' Any order-specific logic, or a logic which could make an impact on the business logic of other modules, 
' should be implemented in a separate module, which is just following the business logic.

''' <summary>
''' Persistent record linking an action, identified by Action_ID and Action_Controller together, to
''' a Role. It is kept out of navigation and cannot be created from the UI.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class ModelActionRole
    Inherits BaseObject

    Public Sub New(session As Session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false.

        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        ' Place here your initialization code.

        MyBase.AfterConstruction()
    End Sub

    Private _Action_ID As String
    ''' <summary>
    ''' Size(255) widens the column beyond the XPO default length of 100 characters.
    ''' </summary>
    <Size(255)> _
    Public Property Action_ID() As String
        Get
            Return _Action_ID
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Action_ID", _Action_ID, value)
        End Set
    End Property

    Private _Action_Controller As String
    ''' <summary>
    ''' Same 255-character limit as Action_ID, so both parts of the action key fit.
    ''' </summary>
    <Size(255)> _
    Public Property Action_Controller() As String
        Get
            Return _Action_Controller
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Action_Controller", _Action_Controller, value)
        End Set
    End Property

    Private _Role As Role
    ''' <summary>
    ''' Role may be null; nothing in this class requires one.
    ''' </summary>
    Public Property Role() As Role
        Get
            Return _Role
        End Get
        Set(value As Role)
            SetPropertyValue(Of Role)("Role", _Role, value)
        End Set
    End Property

End Class
