' Non-persistent object that holds a set of contract field values, each paired with an Is-prefixed
' Boolean flag of the same name. The class has no logic of its own and saves nothing; it only
' carries the flag and value pairs.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraPivotGrid.Preview
Imports DevExpress.Persistent.Base

<DefaultClassOptions, CreatableItem(False), NavigationItem(False), NonPersistent>
Public Class ContractModifyData
  Inherits DevExpress.Persistent.BaseImpl.BaseObject

  Public Sub New(session As Session)
    MyBase.New(session)
  End Sub
  Public Overrides Sub AfterConstruction()
    MyBase.AfterConstruction()
  End Sub

  ''' <summary>
  ''' Most flags are set to False explicitly. IsDefinite and IsTerminateDay have no initializer,
  ''' which gives them the same Boolean default of False.
  ''' </summary>
  Public Property IsContractGroup As Boolean = False
  Public Property ContractGroup As ContractGroup

  Public Property IsDateCreated As Boolean = False
  ''' <summary>
  ''' DateCreated and DateClosed are non-nullable, so they hold DateTime.MinValue until they are
  ''' assigned.
  ''' </summary>
  Public Property DateCreated As DateTime

  Public Property IsDateClosed As Boolean = False
  Public Property DateClosed As DateTime


  Public Property IsState As Boolean = False
  Public Property State As State

  Public Property IsCurrencyName As Boolean = False
  Public Property CurrencyName As CurrencyName

  Public Property IsCurrencyName_Invoice As Boolean = False
  Public Property CurrencyName_Invoice As CurrencyName


  Public Property IsJobNumberObjects As Boolean = False
  Public Property JobNumberObjects As JobNumberObjects


  Public Property IsUniqueObjects As Boolean = False
  Public Property UniqueObjects As UniqueObjects

  Public Property IsHRResponsible As Boolean = False
  Public Property HRResponsible As HRPerson

  Public Property IsDefinite As Boolean
  Public Property Definite As eDefinite

  Public Property IsTerminateDay As Boolean
  Public Property TerminateDay As Long

End Class
