' One part of an XAF view controller, declaring only a simple action field that other parts of the
' partial class assign and handle.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo

Imports AlroNix.Module.Utils
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports System.IO.Compression
Imports DevExpress.Persistent.BaseImpl
Imports System.Xml.Serialization
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting

Partial Public Class InvoiceVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' WithEvents lets methods in other parts of this class handle the action's events through
    ''' Handles clauses.
    ''' </summary>
    Protected WithEvents aGeneratePDFandSendDefaultMailClient_Invoice As DevExpress.ExpressApp.Actions.SimpleAction

End Class
