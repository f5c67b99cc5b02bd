' Persistent XPO record that stores a criteria string for a given view ID and user, together with
' an ActiveViewType number that starts at 3. DeferredDeletion(False) makes XPO delete rows
' physically instead of marking them as deleted.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
<DeferredDeletion(False)>
Public Class HRPersonEventCriteria
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _ViewID As String
    <Size(255)>
    Public Property ViewID As String
        Get
            Return _ViewID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ViewID", _ViewID, value)
        End Set
    End Property


    Private _Criteria As String
    ''' <summary>
    ''' SizeAttribute.Unlimited gives an unbounded column, so long criteria strings are kept whole.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Criteria As String
        Get
            Return _Criteria
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Criteria", _Criteria, value)
        End Set
    End Property


    ''' <summary>
    ''' Reference to a User object, which XPO stores as a foreign key to that user's record.
    ''' </summary>
    Private _User As User
    Public Property User As User
        Get
            Return _User
        End Get
        Set(ByVal value As User)
            SetPropertyValue("User", _User, value)
        End Set
    End Property


    ''' <summary>
    ''' The field initializer sets new objects to 3. Loaded objects take the stored value instead.
    ''' </summary>
    Private _ActiveViewType As Long = 3
    Public Property ActiveViewType As Long
        Get
            Return _ActiveViewType
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("ActiveViewType", _ActiveViewType, value)
        End Set
    End Property

End Class
