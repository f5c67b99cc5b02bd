Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>Outcome of a call (CRM lead activity).</summary>
Public Enum eEventStatus
    eNotSet
    eDone
    eNotAnswered
    eBusy
    eCallBack
End Enum
