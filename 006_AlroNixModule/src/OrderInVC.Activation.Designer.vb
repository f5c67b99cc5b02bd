Partial Public Class OrderInVC
    Inherits DevExpress.ExpressApp.ViewController

     Friend WithEvents aFinalizeOrderIn As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aStornoOrderIn As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aToTable_OrderIn As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aToTableD_OrderIn As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aUp_OrderIn As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aDown_OrderIn As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aGenerateStorageOutFromOrderIn As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aGenerateInvoicefromOrderIn As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aReCalculatePricing_OrderInRows As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aRecalculateOrder As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aGenerateOrderOutTempFromOrderIn As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aGenerateStorageOutFromOrderInFIFO As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aBackToEdit_OrderInHeader As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aProductFinder As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aOrderIn_ChangeRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aOrderInOther_ChangeRows As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aOrderInStorageOutDeliveryNoteOut As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aOrderInStorageOutDeliveryNoteOutInvoice As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aORI_Storno_Invoice As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aORI_Storno_DeliveryNoteOut As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aORI_Storno_StorageOut As DevExpress.ExpressApp.Actions.SimpleAction
     Friend WithEvents aORI_Create_DeliveryInvoice As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aORI_Create_Delivery As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aORI_Create_Invoice As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aGenerateStorageOutFromOrderInBack As DevExpress.ExpressApp.Actions.PopupWindowShowAction
     Friend WithEvents aOrderIn_RecalculateDEV As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
