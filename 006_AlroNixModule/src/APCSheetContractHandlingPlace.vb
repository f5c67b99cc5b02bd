' A lookup record holding a single contract handling place name, which is also its display text.
' It is hidden from navigation and from the New menu, and the name must be filled in before
' saving.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions, NavigationItem(False), CreatableItem(False), DefaultProperty("ContractHandlingPlace")>
Public Class APCSheetContractHandlingPlace
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _ContractHandlingPlace As String
    ''' <summary>
    ''' Validation runs only in the Save context, so an empty name is allowed while editing but
    ''' blocks the save.
    ''' </summary>
    <RuleRequiredField("APCSheetContractHandlingPlace - ContractHandlingPlace", DefaultContexts.Save)>
    Public Property ContractHandlingPlace As String
        Get
            Return _ContractHandlingPlace
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ContractHandlingPlace", _ContractHandlingPlace, value)
        End Set
    End Property
End Class
