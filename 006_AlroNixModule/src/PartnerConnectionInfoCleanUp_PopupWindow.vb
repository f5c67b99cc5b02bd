' Persistent popup object for the partner connection info clean-up window. It holds a ConnectInfo
' text and a list of selected items, each pointing at a PCIDetail record. The popup cannot be
' created from navigation or the New action.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<ImageName("document_connection")>
Public Class PartnerConnectionInfoCleanUp_PopupWindow
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub

    ''' <summary>
    ''' Connection info text that the popup carries alongside the selected items.
    ''' </summary>
    Private _ConnectInfo As String
    Public Property ConnectInfo As String
        Get
            Return _ConnectInfo
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property

    ''' <summary>
    ''' Items whose PartnerConnectionInfoCleanUp_PopupWindow reference points at this object. The
    ''' association name must match the one on the item class exactly.
    ''' </summary>
    <VisibleInListView(False)>
    <Association("PartnerConnectionInfoCleanUp_PopupWindow-PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem", GetType(PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem))>
    Public ReadOnly Property PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem As XPCollection(Of PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)
        Get
            Return GetCollection(Of PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)("PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem")
        End Get
    End Property

End Class
