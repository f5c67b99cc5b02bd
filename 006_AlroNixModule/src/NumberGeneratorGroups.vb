' Persistent group record that a NumberGenerator must reference before it can be saved. It holds
' only a short name and a description, both required on save, and appears under the GeneralStock
' navigation group.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' Számgenerátorok csoportja
''' </summary>
<DefaultClassOptions(), NavigationItem("GeneralStock")> _
Public Class NumberGeneratorGroups
    Inherits BaseObject ' FYI BaseObject already implements IXafBaseObject and INotifyPropertyChanged 


    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)

    End Sub

    ''' <summary>
    ''' Save validation also rejects a ShortName that another group already uses.
    ''' </summary>
    Private _ShortName As String
    <RuleRequiredField("", DefaultContexts.Save)> _
    <RuleUniqueValue("", DefaultContexts.Save)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' Description is checked only for presence, not for uniqueness.
    ''' </summary>
    Private _Description As String
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

End Class
