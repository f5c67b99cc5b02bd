Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering

''' <summary>
''' Has no persistent members beyond the BaseObject key. With DeferredDeletion off, deleting it
''' removes the record at once.
''' </summary>
<DefaultClassOptions>
<DeferredDeletion(False)>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class PartnerConnectionInfoSpecTran_PopupWindow
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub

End Class
