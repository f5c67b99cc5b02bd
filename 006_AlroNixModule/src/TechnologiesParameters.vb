' Holds the settings used to number a Technologies record: a ShortName and the NumberGenerator
' that Technologies.OnSaving calls to fill an empty DocumentNumber. Technologies makes its
' reference to this class required for Save, while this class accepts an empty NumberGenerator, so
' a technology can be numbered only once a generator is set here. OnSaving writes the creation
' time and user once, on the first save.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.AuditTrail

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class TechnologiesParameters
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject holds only before the first commit, so the stamp is never rewritten. The
        ' user is loaded again by key into this Session because the current user object belongs to
        ' another session.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))

        End If
    End Sub


    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _ShortName As String

    ''' <summary>
    ''' Technologies calls GetNewNumber on this generator, passing the generator itself as the first
    ''' argument.
    ''' </summary>
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    Private _NumberGenerator As NumberGenerator

    ''' <summary>
    ''' NonCloneable keeps both creation fields out of cloned copies, so a copy is stamped at its
    ''' own first save.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _ObjectCreated As Date


End Class
