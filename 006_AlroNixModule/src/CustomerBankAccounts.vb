' Stores one bank account of a Customers owner. Setting AccountNumber outside load or save looks
' up a GIROInfo row by the account's first eight characters, then copies that row's ShortName onto
' the account. DisplayName joins the number and short name into the caption that lists and lookups
' show. The IsDefault flag lets an owner pick one account, and AutomaticProcessing is a plain
' stored flag.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Data
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Xpo.DB
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()> _
<NavigationItem("Customers")> _
<DefaultProperty("DisplayName")> _
<CreatableItem(False)> _
Public Class CustomerBankAccounts
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

       Public Overrides Sub AfterConstruction()
           MyBase.AfterConstruction()
       End Sub

       Dim fCustomers As Customers
       ''' <summary>
       ''' XPO pairs this reference by association name with the Customers-side collection.
       ''' NonCloneable keeps a cloned account from inheriting the owner.
       ''' </summary>
       <Association("CustomerBankAccounts", GetType(Customers)), NonCloneable()> _
       Public Property Customers() As Customers
           Get
               Return fCustomers
           End Get
           Set(ByVal Value As Customers)
               SetPropertyValue("Customers", fCustomers, Value)
           End Set
       End Property
       Dim fShortName As String
       Public Property ShortName() As String
           Get
               Return fShortName
           End Get
           Set(ByVal Value As String)
               SetPropertyValue("ShortName", fShortName, Value)
           End Set
       End Property
       Dim fIBAN As String
       Public Property IBAN() As String
           Get
               Return fIBAN
           End Get
           Set(ByVal Value As String)
               SetPropertyValue("IBAN", fIBAN, Value)
           End Set
       End Property
       Dim fSWIFT As String
       Public Property SWIFT() As String
           Get
               Return fSWIFT
           End Get
           Set(ByVal Value As String)
               SetPropertyValue("SWIFT", fSWIFT, Value)
           End Set
       End Property
       Dim fAccountNumber As String
       Public Property AccountNumber() As String
           Get
               Return fAccountNumber
           End Get
           Set(ByVal Value As String)
               SetPropertyValue(Of String)("AccountNumber", fAccountNumber, Value)
               ' Values read from or written to the database skip the lookup, so stored GIROInfo
               ' and ShortName are not overwritten and no query runs per loaded row. Both flags
               ' are checked because Or does not short-circuit.
               If Session.IsObjectsLoading Or Session.IsObjectsSaving Then Return
               ' The first eight characters are the GIRO key; for example "12345678-87654321"
               ' searches GIROID = "12345678". A shorter number is used whole. When nothing
               ' matches, GIROInfo is set to Nothing.
               Me.GIROInfo = Session.FindObject(Of GIROInfo)(CriteriaOperator.Parse("GIROID=?", Mid(Me.AccountNumber, 1, 8)))
               ' ShortName is only replaced on a match, so a typed short name survives an unknown
               ' prefix.
               If Not Me.GIROInfo Is Nothing Then Me.ShortName = Me.GIROInfo.ShortName
           End Set
       End Property

       Public ReadOnly Property DisplayName() As String
           Get
               ' For example, AccountNumber "12345678-87654321" with ShortName "Bank" gives
               ' "12345678-87654321 (Bank)". The value is computed on each read, so it is not a
               ' stored column.
               DisplayName = AccountNumber & " (" & ShortName & ")"
           End Get
       End Property

       Dim fIsDefault As Boolean
       Public Property IsDefault() As Boolean
           Get
               Return fIsDefault
           End Get
           Set(ByVal Value As Boolean)
               SetPropertyValue("IsDefault", fIsDefault, Value)
           End Set
       End Property
       ''' <summary>
       ''' Filled automatically by the AccountNumber setter, but it can also be set directly without
       ''' touching ShortName.
       ''' </summary>
       Private fGIROInfo As GIROInfo
       Public Property GIROInfo() As GIROInfo
           Get
               Return fGIROInfo
           End Get
           Set(ByVal Value As GIROInfo)
               SetPropertyValue("GIROInfo", fGIROInfo, Value)
           End Set
       End Property
       Dim fAutomaticProcessing As Boolean
       Public Property AutomaticProcessing() As Boolean
           Get
               Return fAutomaticProcessing
           End Get
           Set(value As Boolean)
               SetPropertyValue("AutomaticProcessing", fAutomaticProcessing, value)
           End Set
       End Property
   End Class
