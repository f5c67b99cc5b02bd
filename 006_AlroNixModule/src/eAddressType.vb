' Address kinds numbered from Main as 0 through Other as 3.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation


Public Enum eAddressType
    Main = 0
    Transport
    Postal
    Other
End Enum
