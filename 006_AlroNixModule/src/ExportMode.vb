' Enumerations for file types, row sources, export class targets, payment-date and execution-date
' modes, e-mail transport and export VAT modes, all numbered from 0 by position.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp

Public Enum eFileType
    ePDF
    ePicture
    eWord
    eExcel
End Enum

Public Enum eChoiceRowMode
    eFromContractRows
    eFromCertificate
End Enum

Public Enum eExportOidClass
    Controlling
    CostHolder
    VAT
End Enum

Public Enum eDatePaymentMode
    eDateCreated
    eDateExecution
End Enum

Public Enum eEMailMode
    eOutlook
    eExchange
    ePOP3
End Enum


Public Enum eExportMode
    eInternalwithVAT
    eExternalEUwithVAT
    eExternalEUNoVAT
    eExternalOther
    eInversVAT
End Enum


Public Enum eDateExecutionMode
    eHeader
    eRows
End Enum
