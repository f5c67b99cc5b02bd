Imports Xpo = DevExpress.Xpo
Imports DevExpress.ExpressApp.DC

Imports DevExpress.Persistent.Base

''' <summary>
''' SID_NONE is 0, so a default field value means no child.
''' </summary>
Public Enum eSIDChild
    SID_NONE = 0
    SID_WH = 1
    SID_QM1 = 2
    SID_QM2 = 3
    SID_ARAM = 4
    Két = 5 ' named by the Windows module
    Hárm = 6 ' named by the Windows module
    Egy = 7 ' named by the Windows module
    Ngy = 8 ' named by the Windows module
End Enum

Public Enum eAmortizationBeginMode
    eUsageDateBegin
    eOpenbookDateBegin
    eTaxbookDateBegin
End Enum

Public Enum eAmortizationPeriod
    eMonth
    eYear
End Enum

''' <summary>
''' Same numbers as eAmortizationPeriod for eMonth (0) and eYear (1), plus eNotSet as -1. A cast
''' between the two keeps month and year apart.
''' </summary>
Public Enum eAmortizationPeriodEx
    eMonth
    eYear
    eNotSet = -1
End Enum

Public Enum eAmortizationState
    eInitialize
    eNew
    eOpen
    eClose
End Enum

Public Enum eAmortizationTaxMode
    eNormal
    eExceptional
End Enum

Public Enum eDeliveryNoteOutState
    einProgress
    eReady
End Enum

Public Enum eDeliveryNoteInState
    einProgress
    eReady
End Enum

Public Enum eInfoType
    eOpen
    eClose
    eAll
End Enum

''' <summary>
''' The numbers are explicit; renaming members keeps stored values, reordering them does not
''' change meaning.
''' </summary>
Public Enum eConnectionType
    eViaVPN = 0
    eViaSTUNNEL = 1
End Enum

''' <summary>
''' The numbers are explicit, so stored values stay fixed if members are renamed.
''' </summary>
Public Enum eGLRowsTypeSelect
    eOpen = 0
    eClose = 1
    eBoth = 2
End Enum

Public Enum eSQLType
    MSSQL
    MySQL
    PostgreSQL
End Enum

''' <summary>
''' Values are stored by number, and an unnumbered member takes the previous value plus one. So
''' Sales=0, Uses=1, Asset=2, Inventory=3, Disposal=4, Production=5, InventoryTransfer=6,
''' NormalInput=7, CreditNote=8, ReturnBack=9. Inserting or reordering members changes what
''' stored rows mean.
''' </summary>
Public Enum eMoveType
    Sales
    Uses
    Inventory = 3
    Disposal
    Production
    InventoryTransfer
    Asset = 2
    NormalInput = 7
    CreditNote
    ReturnBack
    InventoryIN = 10 ' named by the Windows module
    InventoryOUT = 11 ' named by the Windows module
End Enum

Public Enum eFixedAssetsUsingType
    eCustomers
    eHRPerson
    eCostHolder
End Enum

Public Enum eStepFinancialType
    eNoCheck
    eCheckVAT
    eCheckControlling
    eCheckCOCScanned
    eCheckManager
    eCheckVATPlusControlling
End Enum

''' <summary>
''' Each member has its own bit: eOrders is 1, eInvoices 2, eCOCs 4 and eOffers 8, so members
''' can be combined and tested as flags.
''' </summary>
<Flags>
Public Enum eFinancialEventsType
    eOffers = 8
    eOrders = 1
    eInvoices = 2
    eCOCs = 4
End Enum

Public Enum eGLRowsType
    eNormal
    eOpen
    eClose
    eGLDefaultStatement
    Egyéb = 4 ' named by the Windows module
End Enum

Public Enum eGLClosingType
    eCassa
    eVAT
    eBase
    eRegistry
End Enum


Public Enum eHoldRowType
    Normal
    Hold
End Enum

Public Enum eVATReportDetailRowType
    efromRegistry
    efromInvoice
    efromAccount
    efromCassa
    efromAccountDirect
    efromMixed
End Enum

Public Enum eInventoryStatus
    eOpen
    eClosed
End Enum

Public Enum eDataType
    Invoice
    Offer
    Order
End Enum

Public Enum eReadState
    eSimpleRead
    eTransferOutRead
    eTransferInRead
End Enum

Public Enum eOperationalLogType
    General
    HFR
End Enum


Public Enum eOfferOutState
    eInProgress
    eClosedWON
    eClosedLOST
    eInThinkingOf
End Enum

Public Enum eSalespersonsProposal
    eSuggest
    eNotRecommended
End Enum

Public Enum eOfferAskOutState
    eInProgress
    eSent
End Enum

Public Enum eOfferEventsType
    eOfferAskIn
    eOfferAskOut
    eOfferAnswerIn
    eOfferAnswerOut
End Enum

''' <summary>
''' eNotSet is fixed at 0, so a default field value reads as not set.
''' </summary>
Public Enum eManagementAcceptType
    eNotSet = 0
    eHRPerson = 1
    eManagement = 2
End Enum

Public Enum eSupportType
    eQuestion
    eAnswer
    eCustomersMeeting
End Enum

Public Enum eIssueType
    eQuestion
    eBugReport
    eRequest
    NotSet = 3 ' named by the Windows module
End Enum

''' <summary>
''' Values start at 1. A field left at its default of 0 matches no named member.
''' </summary>
Public Enum eConnectionLevelType
    eLow = 1
    eMedium = 2
    eQuick = 3
End Enum

Public Enum eOfferInState
    eInProgress
    eClosedWON
    eClosedLOST
    eInThinkingOf
    eOrderOut
    eOrderOutAcknowledgement
End Enum

Public Enum eOfferAnswerOutState
    eInProgress
    eClosedWON
    eClosedLOST
    eInThinkingOf
End Enum

''' <summary>
''' eNotSet is -1, so eInProgress starts at 0 and eRejected ends at 6. A field left at its
''' default reads as eInProgress.
''' </summary>
Public Enum eOfferAskInState
    eNotSet = -1
    eInProgress
    eWin
    eLost
    eNextStep
    eWait
    eWaitDecisions
    eRejected
    Bid = 7 ' named by the Windows module
    NextBid = 8 ' named by the Windows module
    Feedback = 9 ' named by the Windows module
    Canceled = 10 ' named by the Windows module
    Done = 11 ' named by the Windows module
End Enum

''' <summary>
''' No member has value 1. A field left at its default of 0 reads as eReject, not eNotSet.
''' </summary>
Public Enum eOfferAnswerInState
    eReject = 0
    eNotSet = -1
    eAccept = 2
End Enum

Public Enum eMoveEventsType
    StorageInFinal
    StorageInBackToEdit
    StorageInStorno
    StorageOutFinal
    StorageOutBackToEdit
    StorageOutStorno
End Enum

Public Enum eOfferInLOSTReason
    eNotSet
    eTooExpensive
    eTooLate
    eChooseConcurrency
    eQualityProblem
    eNoAnswer
    eWINOther
    eOther
End Enum

Public Enum eOfferOutLOSTReason
    eNotSet
    eTooExpensive
    eTooLate
    eChooseConcurrency
    eQualityProblem
    eNoAnswer
    eWINOther
    eOther
End Enum

Public Enum eRegistryDirection
    eInput
    eOutput
End Enum

Public Enum eRegistryAcceptState
    eAccept
    eDecline
End Enum

Public Enum ePACIQType
    eFull
    ePeriodicWithOpen
    ePeriodicNoOpen
End Enum

Public Enum ePACIQRows
    eOpen
    eAccounts
    eFinancialBefore
    eFinancialNoConnect
End Enum

''' <summary>
''' eReceivables is 0 and ePayabels is 1, so a default field value reads as receivables.
''' </summary>
Public Enum ePartnerType
    eNotSet = -1
    ePayabels = 1
    eReceivables = 0
    Connection = 2 ' named by the Windows module
    Forgalmi = 3 ' named by the Windows module
    CustomersFrom = 4 ' named by the Windows module
End Enum

''' <summary>
''' Members are listed out of numeric order, and the explicit numbers are what gets stored. A
''' new state needs a fresh number, 9 or above, not a reused one.
''' </summary>
Public Enum eQuestionStatus
    eActive = 0 ' Aktív
    eReactivated = 6 ' Újranyitott
    eReviewed = 7 ' Javítva
    eProcessedAnswered = 1 '  Válaszolt
    eProcessedCustomerClosed = 2 '  Ügyfél zárta
    eProcessedDuplicate = 3 '  Duplikáció
    eProcessedFixed = 4 '  Javítva
    eProcessedInsufficientInformation = 5 ' Kell több információ
    eInProgress = 8 ' Folyamatban
End Enum

Public Enum eQuestionClosed
    eOpen
    eClosed
End Enum


Public Enum eFullNameOrder
    eFirstNameLastName
    eLastNameFirstName
End Enum

''' <summary>
''' Values match DateTime.Month, 1 for January through 12 for December, so casting between them
''' needs no offset.
''' </summary>
Public Enum eMonths
    eJanuary = 1
    eFebruary = 2
    eMarch = 3
    eApril = 4
    eMay = 5
    eJune = 6
    eJuly = 7
    eAugust = 8
    eSeptember = 9
    eOctober = 10
    eNovember = 11
    eDecember = 12
End Enum

Public Enum ePaymentDiscipline
    eNotSet
    eGood
    eDay0_15
    eDay30_60
    eDay60to
End Enum

Public Enum eOpportunityStatus
    None
    Won
    Canceled
    OutSold
End Enum

Public Enum eOpportunityRating
    Hot
    Warm
    Cold
End Enum

Public Enum eOpportunityType
    eRent
    eSold
End Enum

Public Enum eMileStonePayment
    eSigned
    eEnterIntoPossession
    eOther
End Enum

Public Enum eLeadSource
    ColdCall
    ExistingCustomer
    SelfGenerated
    EmployeeReferral
    Partner
    PublicRelations
    Seminar
    TradeShow
    Web
    WordOfMouth
    Advertisement
    Other
End Enum

Public Enum eLeadStatus
    None
    Lost
    CannotContact
    NoLongerInterested
    Canceled
    Qualified
    newlead = 6 ' named by the Windows module
End Enum

''' <summary>
''' eNotSet sits in the middle with value 4. A default field value of 0 reads as ePartnerDebit.
''' </summary>
Public Enum eTransactionType
    ePartnerDebit
    ePartnerCredit
    eNormalCredit
    eNormalDebit
    eNotSet
    eCorrectionDebitHUF
    eCorrectionCreditHUF
    ICSE_C = 7 ' named by the Windows module
    ICSE_E = 8 ' named by the Windows module
    ICSE_EO = 9 ' named by the Windows module
    ICSE = 10 ' named by the Windows module
    Egyéb = 11 ' named by the Windows module
End Enum

''' <summary>
''' InCash takes 0, so a field left at its default reads as InCash; NotSet must be assigned
''' explicitly as -1.
''' </summary>
Public Enum ePayMode
    NotSet = -1
    InCash
    InTransfer
    InOther
    InBarter
    InContinuous
    eCashOnOffer
End Enum

Public Enum eInvoiceState
    eNoState
    eInvoiceReadyState
    eNOInvoiceState
End Enum


Public Enum eWinLoss
    eRateDiffWin
    eRateDiffLoss
    eRoundingWin
    eRoundingLoss
    eRevaluationWin
    eRevaluationLoss
End Enum

Public Enum eLiquidAssetsType
    NormalCheckout
    NormalBank
    DepositCheckout
    Compensatory
    CurrencyCheckout
    SpecialTransaction
    TechnicalTransaction
    SimpleReceipt
    Virtual
    CassaHUF = 9 ' named by the Windows module
    CassaMSC = 10 ' named by the Windows module
    CassaMNB = 11 ' named by the Windows module
    CassaEGyeb = 12 ' named by the Windows module
    CassaEUR = 13 ' named by the Windows module
    CassaBaby = 14 ' named by the Windows module
    CassaHUN = 15 ' named by the Windows module
    CassaFrt = 16 ' named by the Windows module
    Pénztáros = 17 ' named by the Windows module
    Óvadék = 18 ' named by the Windows module
    Érték = 19 ' named by the Windows module
    Áfa_körön_kivül = 20 ' named by the Windows module
    Önkormányzatok_bevételei = 21 ' named by the Windows module
    Kezességvállalás_értéke = 22 ' named by the Windows module
    Kaució = 23 ' named by the Windows module
    Biztosíték = 24 ' named by the Windows module
End Enum

Public Enum eVAT2MType
    eDetail
    eCummulative
End Enum

''' <summary>
''' eNotSet is -1, so eOfferInAsk is 0 and is what a default field value reads as.
''' </summary>
Public Enum eRegistryCRMType
    eNotSet = -1
    eOfferInAsk
    eOrderIn
    eOfferIn
    eComplaintIn
End Enum

Public Enum eWorkType
    eGuarantee
    ePayable
    eMixed
End Enum

Public Enum eWorkRowType
    eServices
    eManual
End Enum

Public Enum eMeetPlace
    eCustomersOffice
    eOurOffice
    eOtherPlace
End Enum

Public Enum eRegeneratorErrorType
    eNotSet
    eInvoiceError
    eDeliveryError
    eStorageError
End Enum

Public Enum eCheckOp
    eBetweenIncluded
    eBetweenExcluded
    eAtLeast
    eMoreThan
    eAtMost
    eLessThan
    eEqual
    eNotEqual
    eIsNotNull
    eIsNull
End Enum

Public Enum eVATAvowalType
    eGeneral
    eFinancial
    None = 2 ' named by the Windows module
End Enum

Public Enum eStoragePDACollectionType
    eIsInventory
    eIsLocationIn
    eIsLocationOut
End Enum

Public Enum eStoragePDACollectionHeaderStatus
    eOpen
    eClosed
    eReady
End Enum

''' <summary>
''' Each value equals the number of year digits, for example YearTwoDigit = 2 for "24". No
''' member has value 3.
''' </summary>
Public Enum eYearFormat
    YearNoDigit = 0
    YearOneDigit = 1
    YearTwoDigit = 2
    YearFourDigit = 4
End Enum

Public Enum eViewMode
    eTableView
    ePivotView
    eBothView
End Enum
Public Enum eImportMode
    eInternalwithVAT
    eExternalEUwithVAT
    eExternalEUNoVAT
    eExternalOther
End Enum

''' <summary>
''' eOut is 0, so a field left at its default reads as output VAT.
''' </summary>
Public Enum eVATMode
    eIn = 1
    eOut = 0
    ' named by the Windows module for the partner account its caller books: eIn for payables, eOut for receivables
    SupVat = eIn ' the bank import's supplier rows
    BirVat = eOut ' the bank import's customer rows
    AFA = eOut ' the corner's sales
    Tartalmaz = eOut ' Daltenia's sales
End Enum

''' <summary>
''' No member has value 0, so a field left at its default matches no named member.
''' </summary>
Public Enum eSyscType
    eNormalSysnc = 1
    eFirstSync = 2
    SPZtoOutlook = 3 ' named by the Windows module
    OutlooktoSPZ = 4 ' named by the Windows module
End Enum

Public Enum eBusinessSyncType
    eClient
    eSecureWeb
End Enum

Public Enum eDavConnectorOutStateType
    eIn
    eOut
    eError
End Enum

''' <summary>
''' No member has value 0, so a field left at its default matches no named member.
''' </summary>
Public Enum eOverWriteDataType
    OverWriteOutlookData = 1
    OverWriteAlroNixData = 2
End Enum

Public Enum eCoCType
    eSimple = 0
    eAlarm = 1
End Enum
Public Enum eChapterType
    eNumber = 0
    eChapter = 1
End Enum
''' <summary>
''' Values without explicit numbers follow listing order: eOpened=0, eClosed=1, eReopened=2,
''' eReadyforClose=3.
''' </summary>
Public Enum eWorkSheetState
    eOpened
    ''' <summary>
    ''' ImageName sets the image XAF shows next to this value in editors and lists.
    ''' </summary>
    <ImageName("lock")>
    eClosed
    eReopened
    ''' <summary>
    ''' ImageName sets the image XAF shows next to this value in editors and lists.
    ''' </summary>
    <ImageName("check")>
    eReadyforClose
End Enum
Public Enum eImmovablesTypes
    eApartment
    eOffice
    eContainer
    eGarage
    eStudentHostel
    raktar = 5 ' named by the Windows module
    FogyasztoiMero = 6 ' named by the Windows module
    Uzlet = 7 ' named by the Windows module
End Enum
Public Enum eImmovablesRentState
    eFree
    eAdvancedMoney
    eLease
    eRentPassing
    eLeaseBack
    eOutOfOrder
End Enum
Public Enum eImmovableSoldState
    eFree
    eAdvanceMoney
    eMemorandum
    ePreliminary
    eSold
    ePossession
    eOutOfOrder
End Enum
Public Enum eBackJob
    eBackJobNone
    eBackJobInitialize
    eBackJobStart
    eBackJobPause
    eBackJobStop
    eBackJobError
End Enum
Public Enum eRegistryMainType
    eAccount
    eOther
    eInvoiceAdvance
    eInvoiceAdvanceAsk
    eInvoiceFinal
    eCRM
End Enum
Public Enum eBackErrors
    eLocalDirectoryExist
End Enum
Public Enum eCheckType
    eNumber
    eText
    eDate
End Enum
''' <summary>
''' NotSet is -1, so ToStreet is 0 and is what a default field value reads as.
''' </summary>
Public Enum eWindowDirection
    NotSet = -1
    ToStreet
    ToCourtyard
End Enum

Public Enum eRightState
    ePossessor
    eUsufructuary
End Enum
Public Enum eInsuranceState
    eNothing
    eByCustomers
    eByCustomersFrom
End Enum
Public Enum eOwnerState
    eOwner
    eRenter
    eCourtesyUse
End Enum
Public Enum eInvoiceRowMainType
    TurnOverMaterial
    TurnOverServices
    Advance
End Enum
Public Enum eInvoiceRowType
    FromOrder
    FromManual
    FromWorkSheet
    FromContract
    normal = 4 ' named by the Windows module
End Enum
Public Enum eInvoiceRowCorrigendumType
    eNormal
    eOriginalMinus
    eNew
End Enum
''' <summary>
''' Stored numbers run 0, 2, 3, 4, 5, 6, then 7 for eStorageOutAndDeliveryNoteOut and 8 for
''' eInvoiceFinal. No member has value 1.
''' </summary>
Public Enum eInvoiceStrategy
    eInvoiceAdvanceAsk = 0
    eInvoiceAdvance = 2
    eInvoice = 3
    eDeliveryNoteOutAndInvoice = 4
    eStorageOutAndDeliveryNoteOutAndInvoice = 5
    eDeliveryNoteOut = 6
    eStorageOutAndDeliveryNoteOut
    eInvoiceFinal
End Enum
''' <summary>
''' eProducts is 0, ePacketNumber 1 and eSerialNumber 2.
''' </summary>
Public Enum eOutMode
    eProducts = 0   'mennyiseg + termek
    ePacketNumber   'csomagszam 
    eSerialNumber   'gyari szam
End Enum
''' <summary>
''' eNotSet is fixed at 0, so a default field value reads as not set; the rest follow as 1, 2,
''' 3.
''' </summary>
Public Enum eOrderOutStockQueryType
    eNotSet = 0
    eProduct
    eStorageComputed
    eInMinimum
End Enum

Public Enum eOrderOutMainType
    eFromProducts
    eFromInstallation
    eFromServices
End Enum
Public Enum eOrderOutState
    InProgress
    Started
    Closed
End Enum
Public Enum eOfferOutMainType
    eFromProducts
    eFromInstallation
End Enum
Public Enum eOfferOutMainType2
    eOfferDetail
    eOfferDetailNoSum
    eOfferUnique
End Enum
Public Enum eORIStornoDeliveryNoteOutType
    eStornoDeliveryNoteOut
    eStornoDeliveryNoteOutStorageOut
End Enum
Public Enum eORIStornoInvoiceType
    eStornoInvoice
    eStornoInvoiceDelivery
    eStornoInvoiceDeliveryStorageOut
End Enum
Public Enum eInvoiceTypeBase
    eEarnestofTender
    eAdvancePayment
    eNormalInvoice
    eFinalInvoice
    eCustomRate
End Enum
Public Enum eReinvoiceMode
    eNotSet
    eDirect
    eGeneral
End Enum
Public Enum eRRFCT_Type
    eTechnical
    eReal
End Enum
Public Enum eRowType
    IsProduct
    IsOther
    IsInstallation
End Enum
Public Enum ePriceMode

    eDEVToHUF
    eHUFToDEV
End Enum
Public Enum eWeightMode
    eTotalWeightperQuantity
    eUnitWeightperQuantity
End Enum
Public Enum eLCCountMode
    eFix
    eVariable
End Enum
''' <summary>
''' Values are -1, 0 and 2; no member has value 1. A default field value reads as eReadyforSign.
''' </summary>
Public Enum eSalesPolicyDocumentState
    eDeleted = -1
    eReadyforSign = 0
    eSigned = 2
End Enum
Public Enum eCheckResult
    eSuccess
    eFailed
End Enum
Public Enum eInstallationDocumentationStatus
    ePublic
    ePrivat
    eCustomers
End Enum
Public Enum ePlace
    Left
    Center
    Right
End Enum
Public Enum eProductType
    eNormal
    eSerialNumber
    ePacketNumber
End Enum
Public Enum eProductsDocumentationStatus
    ePublic
    ePrivat
    Draft = 2 ' named by the Windows module
    Folyamatban = 3 ' named by the Windows module
    Ok = 4 ' named by the Windows module
    Removed = 5 ' named by the Windows module
End Enum

Public Enum ePreferredContactMethod
    Any
    Email
    Phone
    Fax
    Mail
End Enum

''' <summary>
''' eNotSet is fixed at 0, so a default field value reads as not set.
''' </summary>
Public Enum eIsNewContactNoWhy
    eNotSet = 0
    eDidNotKnow = 1
    eDidNotFund = 2
    eOther = 3
End Enum

Public Enum eExpenseType
    eLost = 0
    eMultimedia = 1
    ePrize = 2
    eEducation = 3
    eTravel = 4
    eAdvertisement = 5
    eFood = 6
End Enum

''' <summary>
''' eNotSet is -1, so ePartnerTask is 0 and is what a default field value reads as.
''' </summary>
Public Enum eTaskDuty
    eNotSet = -1
    ePartnerTask
    eSubcontractorTask
    eMyTask
End Enum

Public Enum eManagementQualificationState
    eNotSet
    eCreditental
    eNotCreditental
End Enum

Public Enum eRoomCount
    eNone
    eHalf
    eNormal
End Enum

Public Enum eProjectBarType
    eDeadline
    eProjectSummary
    eSummary
    eMilestone
    eProgress
    eSplit
    eTask
End Enum

Public Enum eRTFExportFileType
    ePDF
    eRTF
    eWord
    eWordXDoc
End Enum

Public Enum eHTMLMailTemplateState
    eInProgress
    eReady
    eDisposed
End Enum

Public Enum eWFAction
    eQuitWithSucces
    eQuitWithFailure
    eGotoNextStep
End Enum

#Region "buhaa"


Public Enum eGLReportType
    GeneralLedger
    Controlling
End Enum


Public Enum eGLReportState
    eInProgress
    eReady
End Enum

''' <summary>
''' Listing order differs from value order: eGLFinal=0, eRegistry=1, eInvoice=2, eGLEditable=3.
''' </summary>
Public Enum eGLReportRowsState
    eGLFinal
    eGLEditable = 3
    eRegistry = 1
    eInvoice = 2
End Enum


Public Enum eGLReportOwner
    ePublic
    ePrivate
End Enum

Public Enum eGLReportRowsType
    eBallance
    eIncoming
End Enum

Public Enum eGLReportDashboardType
    eNoDashboard
    eDashboard1
    eDashboard2
    eDashboard3
    eDashboard4
End Enum

Public Enum eGLDocumentType
    eGLMixed
    eGLAccount
    eGLBank
    eGLCassa
    eGLCompensation
    eGLRateDiff
    eLateCharge
    Payment = 7 ' named by the Windows module
    Collection = 8 ' named by the Windows module
    MoveFrom = 9 ' named by the Windows module
    MoveTo = 10 ' named by the Windows module
    Invoice = 11 ' named by the Windows module
End Enum

Public Enum eGLRowsTypeVAT
    eNettoRow
    eVATRow
    eRoundingRow
    None = 3 ' named by the Windows module
    Brutto = 4 ' named by the Windows module
End Enum


#End Region
