Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Sales policy of APC sheet products: header of its rows.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetByProductsSalesPolicyH
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Association("APCSheetByProductsSalesPolicyH - APCSheetByProductsSalesPolicyR"), Aggregated>
    Public ReadOnly Property APCSheetByProductsSalesPolicyR() As XPCollection(Of APCSheetByProductsSalesPolicyR)
        Get
            Return GetCollection(Of APCSheetByProductsSalesPolicyR)("APCSheetByProductsSalesPolicyR")
        End Get
    End Property
End Class
