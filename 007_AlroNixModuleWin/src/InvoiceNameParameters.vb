' Holds one invoice naming parameter as a persistent XPO row: an import type, a short name and a
' Controlling entry restricted in the UI to non-parent records.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Hidden from navigation and the New menu. Daltenia lists every row whose PHImportType value is 1.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class InvoiceNameParameters
    Inherits BaseObject
    ''' <summary>
    ''' XPO passes in the session that owns the row whenever it loads or creates one.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Private _PHImportType As ePHImportType
    Public Property PHImportType As ePHImportType
        Get
            Return _PHImportType
        End Get
        Set(ByVal value As ePHImportType)
            ' SetPropertyValue records the change for the session's next commit. An open Daltenia
            ' list reflects a new import type only after its collection is read again.
            SetPropertyValue("PHImportType", _PHImportType, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property


    Private _Controlling As Controlling
    ''' <summary>
    ''' This limits only the lookup offered in the UI to Controlling records whose IsParent is
    ''' False. A value assigned in code is not checked against it.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")> _
    Public Property Controlling As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling", _Controlling, value)
        End Set
    End Property

End Class
