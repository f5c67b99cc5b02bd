' Holds a factoring send date and send number with a chosen InvoiceFactoringParameter; its
' attributes keep it out of the database, the New menu and the navigation.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports System.Reflection

<NonPersistent(), CreatableItem(False), NavigationItem(False), DefaultClassOptions()> _
Public Class InvoiceFactoringPopup
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Public Property Factoring_Send_Date As DateTime

    Public Property Factoring_Send_Number As String

    Public Property InvoiceFactoringParameter As InvoiceFactoringParameter
End Class
