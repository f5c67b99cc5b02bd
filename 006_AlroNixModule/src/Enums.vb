' Enumerations for the module's business choices, such as price-list row kinds, statuses, cash,
' cost and fixed-asset categories, and event and contact types. A member without an explicit value
' takes the previous value plus one, and the first starts at 0. Inserting or reordering such
' members therefore renumbers every later one. Several enums mix implicit and explicit values, and
' some attach image names for display.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Persistent.Base

Public Enum ImmovablesPriceListRowsType
    Apartments
    Offices
    Garages
    Containers
End Enum

Public Enum eABRQueryDateType
    eFromDateExecution
    eFromDateRegistry
End Enum

Public Enum eAPCStatus
    eRegistered
    eSigned
    eSendToBank
    eSendToInsurrance
    eAccepted
    eReject
End Enum

Public Enum eAccountSum
    e1_4
    e5_9
End Enum

''' <summary>
''' Values do not follow declaration order: eTwoWeekly is 5 even though it sits between eWeekly (1)
''' and eMonthly (2), so sorting by value puts it last.
''' </summary>
Public Enum eActionFrequency
    eDaily = 0
    eWeekly = 1
    eTwoWeekly = 5
    eMonthly = 2
    eQuarter = 3
    eYear = 4
End Enum

Public Enum eBallanceRowType
    eCalcRows
    eSumRow
End Enum

Public Enum eBankCost
    eBEN
    eSHA
    eOUR
End Enum

Public Enum eBarType
    eAccounted
    eOrdered
    eReported
    eOrderArrive
End Enum

Public Enum eCRMTargetStage
    eClosedWON
    eClosedLOST
    eProspecting
    eQualification
    eProposal
End Enum

Public Enum eCRMTargetType
    eNewBusiness
    eExistingBusiness
End Enum

Public Enum eCRMTaskType
    ePhone
    eMeeting
    eDoIt
End Enum

Public Enum eCashMoveType
    eIn
    eOut
    ''' <summary>
    ''' eNotSet comes last here, so its value is 2, unlike enums where eNotSet is 0 or -1.
    ''' </summary>
    eNotSet
End Enum

Public Enum eCashType
    ePartner
    eNormal
    eCorrectionHUF
    ''' <summary>
    ''' The first three members take 0 to 2 implicitly, so these explicit values continue the
    ''' sequence without a gap.
    ''' </summary>
    NoCash = 3 ' named by the Windows module
    BankTransfer = 4 ' named by the Windows module
End Enum

Public Enum eChatDirection
    eIn
    eOut
End Enum

Public Enum eCirculationType
    eAccaount
    eMoving
End Enum

Public Enum eContactsRoles
    eDecisionMakingProject
    eAdministrator
    eDecisionMakingFinancial
End Enum

''' <summary>
''' ImageName sets the image XAF shows with each value in lists and editors.
''' </summary>
Public Enum eContractRowsCOCState
    <ImageName("")> eNotCertificated
    <ImageName("document_certificate")> eCertificated
End Enum

Public Enum eContractRowsInvoiceState
    <ImageName("")> eNotInvoiced
    <ImageName("document_lock")> eInvoiced
End Enum

Public Enum eContractRowsRRFCState
    <ImageName("")> eNotControlled
    <ImageName("books")> eControlled
End Enum

Public Enum eContractRowsType
    <ImageName("")> eFix
    <ImageName("")> eMileStone
    <ImageName("")> eVariable
    <ImageName("")> eAdvance
    <ImageName("")> eCustomRate
End Enum

''' <summary>
''' eNotSet is -1, so a field of this type that was never assigned holds 0 and reads as eIn, not
''' eNotSet.
''' </summary>
Public Enum eControllingDirection
    eIn = 0
    eOut = 1
    eNotSet = -1
End Enum

Public Enum eConversationType
    ''' <summary>
    ''' eNotset is -1, so a default 0 reads as ePhone.
    ''' </summary>
    eNotset = -1
    ePhone = 0
    ePersonal = 1
    eMail = 2
End Enum

Public Enum eCostRecordBaseMode
    eFix
    eCosuption
    ''' <summary>
    ''' eFix and eCosuption are 0 and 1, so these explicit values follow on from them directly.
    ''' </summary>
    Kiírásra = 2 ' named by the Windows module
    Beállításokban = 3 ' named by the Windows module
End Enum

Public Enum eCostRecordMode
    eNormal
    eQuarter
    Egy_Soros = 2 ' named by the Windows module
    Ertek_Kiolvasos_Erteke = 3 ' named by the Windows module
    Havi = 4 ' named by the Windows module
End Enum

Public Enum eCreateContractsFrom
    eOrderInAcknowledgement
    eOfferOutHeader
End Enum

Public Enum eDefinite
    eFixedTerm
    eIndefinite
End Enum

Public Enum eDeliveryType
    eNotSet
    eFax
    eMail
    ePostal
    eLetter
    ePhone
    eOther
End Enum

Public Enum eDisQualificationLeadStatus
    ''' <summary>
    ''' Numbering starts at 1, so the default 0 matches no member.
    ''' </summary>
    Lost = 1
    CannotContact = 2
    NoLongerInterested = 3
    Canceled = 4
End Enum

Public Enum eEventDirection
    eIn
    eOut
End Enum

Public Enum eEventType
    eMeeting
    ePhoneConversation
    eEmailOut
    eEMailIn
    eAlert
    eBusinessDirectory
    ''' <summary>
    ''' The six members above take 0 to 5, so Schedule and Email continue as 6 and 7.
    ''' </summary>
    Schedule = 6 ' named by the Windows module
    Email = 7 ' named by the Windows module
End Enum

Public Enum eFixedAssestsTransactionType
    eActivation
    eReactivation
End Enum

Public Enum eFixedAssetsCardPlanRowsType
    eActivated
    eNormal
    eKeyChange
    eExtraDecrepation
    eExtraActivated
    eTerminate
End Enum

Public Enum eFixedAssetsMoveType
    eActivation
    eExtraActivation
    eDisposalBrutto
    eDisposalDepreciation
    eDepreciation
    eInvestment
    eInventoryShortageBrutto
    eInventoryShortageDepreciation
    eSoldBrutto
    eSoldDepreciation
    eExtraDepreciation
End Enum

Public Enum eFixedAssetsPeriod
    eYear
    eMonth
    eQuarter
End Enum

Public Enum eFixedAssetsSpecies
    eFixedAssets
    eIntangibleAssets
    eSmallValueOfFixedAssets
End Enum

Public Enum eFixedAssetsState
    eWaitForActivate
    eReadyForUse
    eInUse
    eWaitForOther
    eTerminated
End Enum

Public Enum eFixedAssetsTerminalReason
    eNone
    eSold
    eInventoryShortage
    eDisposal
End Enum

Public Enum eFixedAssetsUsingMoveType
    eIn
    eOut
End Enum
