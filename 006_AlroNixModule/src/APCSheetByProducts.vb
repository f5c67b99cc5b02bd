Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A product row of an APC sheet.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetByProducts
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Association("APCSheetHeader-APCSheetByProducts")>
    Public Property APCSheetHeader() As APCSheetHeader
        Get
            Return _APCSheetHeader
        End Get
        Set(ByVal value As APCSheetHeader)
            SetPropertyValue(Of APCSheetHeader)("APCSheetHeader", _APCSheetHeader, value)
        End Set
    End Property
    Private _APCSheetHeader As APCSheetHeader
End Class
