' Persistent XPO record of one event under a Question, holding its status, free text, direction
' and an optional FileData attachment. Each setter goes through SetPropertyValue so that changes
' are tracked. The class attributes keep the type out of the navigation and out of the new-item
' menus.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' One event of a support question: its opening, a status change (reviewed, in progress,
''' closed) or a project note, with its text, an optional attachment and its direction (eIn from
''' the customer, eOut from the support side).
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class Events
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' This is a plain reference without an Association attribute, so setting it links the event to
    ''' a question without adding it to any collection declared here.
    ''' </summary>
    Private _Question As Question
    Public Property Question() As Question
        Get
            Return _Question
        End Get
        Set(ByVal value As Question)
            SetPropertyValue(Of Question)("Question", _Question, value)
        End Set
    End Property

    ''' <summary>
    ''' The status is recorded on the event itself, and nothing here writes it back to the question.
    ''' </summary>
    Private _QuestionStatus As eQuestionStatus
    Public Property QuestionStatus() As eQuestionStatus
        Get
            Return _QuestionStatus
        End Get
        Set(ByVal value As eQuestionStatus)
            SetPropertyValue(Of eQuestionStatus)("QuestionStatus", _QuestionStatus, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Unlimited size gives Description a text column with no length limit.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Private _EventDirection As eEventDirection
    Public Property EventDirection() As eEventDirection
        Get
            Return _EventDirection
        End Get
        Set(ByVal value As eEventDirection)
            SetPropertyValue(Of eEventDirection)("EventDirection", _EventDirection, value)
        End Set
    End Property

    Private _Attachment As FileData
    Public Property Attachment() As FileData
        Get
            Return _Attachment
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("Attachment", _Attachment, value)
        End Set
    End Property
End Class
