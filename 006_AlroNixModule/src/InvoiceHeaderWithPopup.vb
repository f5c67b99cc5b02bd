' Non-persistent input object with two texts of unlimited size and a NotNeedFinancial flag, which
' the constructor sets to False; its attributes keep it out of the database, the New menu and the
' navigation.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors

<NonPersistent(), CreatableItem(False), NavigationItem(False), DefaultClassOptions()> _
Public Class InvoiceHeaderWithPopup
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
        NotNeedFinancial = False
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    <Size(SizeAttribute.Unlimited)>
    Public Property Description As String

    <Size(SizeAttribute.Unlimited)>
    Public Property DescriptionHeader As String

    Public Property NotNeedFinancial As Boolean

End Class
