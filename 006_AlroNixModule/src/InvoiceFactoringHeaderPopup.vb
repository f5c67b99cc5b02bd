' Holds the values entered for a factoring header: a document number, a description, an execution
' date, an interest percentage and two file attachments.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports System.Reflection
Imports System.ComponentModel

''' <summary>
''' NonPersistent keeps XPO from mapping the class to a table, and CreatableItem(False) with
''' NavigationItem(False) keep it off the New menu and the navigation.
''' </summary>
<NonPersistent(), CreatableItem(False), NavigationItem(False), DefaultClassOptions()> _
Public Class InvoiceFactoringHeaderPopup
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Public Property DocumentNumber As String

    Public Property ContractFile As FileData

    Public Property Description As String

    Public Property DateExecution As DateTime

    Public Property InterestPercent As Double

    Public Property SpreadFile As FileData
End Class
