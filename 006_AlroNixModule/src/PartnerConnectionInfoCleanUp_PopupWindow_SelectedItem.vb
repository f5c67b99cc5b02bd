' One selected line of the clean-up popup, linking a PCIDetail record to the
' PartnerConnectionInfoCleanUp_PopupWindow that owns it.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    ''' <summary>
    ''' Back reference of the association: setting it adds this item to the owner's collection. The
    ''' association text must equal the owner's attribute character for character.
    ''' </summary>
    Private _PartnerConnectionInfoCleanUp_PopupWindow As PartnerConnectionInfoCleanUp_PopupWindow
    <Association("PartnerConnectionInfoCleanUp_PopupWindow-PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem", GetType(PartnerConnectionInfoCleanUp_PopupWindow))>
    Public Property PartnerConnectionInfoCleanUp_PopupWindow As PartnerConnectionInfoCleanUp_PopupWindow
        Get
            Return _PartnerConnectionInfoCleanUp_PopupWindow
        End Get
        Set(value As PartnerConnectionInfoCleanUp_PopupWindow)
            SetPropertyValue(Of PartnerConnectionInfoCleanUp_PopupWindow)("PartnerConnectionInfoCleanUp_PopupWindow", _PartnerConnectionInfoCleanUp_PopupWindow, value)
        End Set
    End Property

    ''' <summary>
    ''' The PCIDetail record this line selects. It is a plain reference with no association, so
    ''' PCIDetail has no collection of these items.
    ''' </summary>
    Private _PCIDetail As PCIDetail
    Public Property PCIDetail As PCIDetail
        Get
            Return _PCIDetail
        End Get
        Set(value As PCIDetail)
            SetPropertyValue(Of PCIDetail)("PCIDetail", _PCIDetail, value)
        End Set
    End Property

End Class
