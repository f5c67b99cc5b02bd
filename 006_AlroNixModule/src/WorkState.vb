' Stored work state with a required ShortName, an unlimited Description and an IsOperationalLog
' flag that is validated when saving. New states start with the flag cleared.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System.ComponentModel


<DefaultClassOptions()>
<NavigationItem(False), CreatableItem(False)>
Public Class WorkState
    Inherits BaseObject

    Private _ShortName As String
    Private _Description As String
    Private _IsOperationalLog As Boolean

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.IsOperationalLog = False
    End Sub
    <RuleRequiredField("WorkState - ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("ShortName", _ShortName, Value)
        End Set
    End Property
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            SetPropertyValue("Description", _Description, Value)
        End Set
    End Property
    ''' <summary>
    ''' RuleUniqueValue fails the Save when another saved WorkState already holds the same
    ''' IsOperationalLog value.
    ''' </summary>
    <RuleUniqueValue("WorkState - IsOperationalLog", DefaultContexts.Save)>
    Public Property IsOperationalLog() As Boolean
        Get
            Return _IsOperationalLog
        End Get
        Set(ByVal Value As Boolean)
            SetPropertyValue("IsOperationalLog", _IsOperationalLog, Value)
        End Set
    End Property
End Class
