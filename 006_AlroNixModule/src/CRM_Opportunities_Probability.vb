' Persisted lookup of named probability levels under the CRM navigation group. Both fields carry
' validation rules that run in the Save context, so invalid values can be assigned but stop the
' object from being saved.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem("CRM")>
Public Class CRM_Opportunities_Probability
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _ShortName As String
    ''' <summary>
    ''' Saving with an empty short name fails this rule.
    ''' </summary>
    <RuleRequiredField("CRM_Opportunities_Probability-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(ShortName), _ShortName, value)
        End Set
    End Property

    Private _Probability As Long
    ''' <summary>
    ''' At save, values from 0 through 100 inclusive pass: 100 passes, while 101 or -1 fails the
    ''' rule.
    ''' </summary>
    <RuleRange("CRM_Opportunities_Probability-Probability", DefaultContexts.Save, 0, 100)>
    Public Property Probability() As Long
        Get
            Return _Probability
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)(NameOf(Probability), _Probability, value)
        End Set
    End Property
End Class
