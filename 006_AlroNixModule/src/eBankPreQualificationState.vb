' Bank pre-qualification states, with eNotSet as the default 0.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo

Public Enum eBankPreQualificationState
    eNotSet
    eAccept
    aReject
End Enum
