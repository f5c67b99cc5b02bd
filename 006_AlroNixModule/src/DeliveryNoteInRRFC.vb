' Persistent link between one DeliveryNoteInRows row and one RegistryRowsFinancialControlling row,
' carrying a controlled quantity and a HUF bonus. After every save, OnSaved sums the controlled
' quantities of all links to the same row into that row. It then recomputes the header's
' IsControlled flag and commits.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraPivotGrid.Preview
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class DeliveryNoteInRRFC
  Inherits DevExpress.Persistent.BaseImpl.BaseObject
  Public Sub New(session As Session)
    MyBase.New(session)
  End Sub
  Public Overrides Sub AfterConstruction()
    MyBase.AfterConstruction()
  End Sub
  Private _DeliveryNoteInRows As DeliveryNoteInRows
  Public Property DeliveryNoteInRows() As DeliveryNoteInRows
    Get
      Return _DeliveryNoteInRows
    End Get
    Set(ByVal value As DeliveryNoteInRows)
      SetPropertyValue("DeliveryNoteInRows", _DeliveryNoteInRows, value)
    End Set
  End Property

  Private _RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
  Public Property RegistryRowsFinancialControlling() As RegistryRowsFinancialControlling
    Get
      Return _RegistryRowsFinancialControlling
    End Get
    Set(ByVal value As RegistryRowsFinancialControlling)
      SetPropertyValue("RegistryRowsFinancialControlling", _RegistryRowsFinancialControlling, value)
    End Set
  End Property

  Private _QTT_Controlled As Double
  Public Property QTT_Controlled() As Double
    Get
      Return _QTT_Controlled
    End Get
    Set(ByVal value As Double)
      SetPropertyValue("QTT_Controlled", _QTT_Controlled, value)
    End Set
  End Property

  Private _BonusHUF As Double
  Public Property BonusHUF() As Double
    Get
      Return _BonusHUF
    End Get
    Set(ByVal value As Double)
      SetPropertyValue("BonusHUF", _BonusHUF, value)
    End Set
  End Property

  Protected Overrides Sub OnSaved()
    MyBase.OnSaved()
    ' Every link to the same row is reloaded, so the total is rebuilt from scratch rather than
    ' adjusted. For example, links of 3 and 2 give the row a QTT_Controlled of 5.
    Dim cRRFC As XPCollection(Of DeliveryNoteInRRFC) = New XPCollection(Of DeliveryNoteInRRFC)(Session, CriteriaOperator.Parse("DeliveryNoteInRows=?", Me.DeliveryNoteInRows))
    Dim SumQTT_Controlled As Double = 0
    For Each i As DeliveryNoteInRRFC In cRRFC
      SumQTT_Controlled = SumQTT_Controlled + i.QTT_Controlled
    Next
    Me.DeliveryNoteInRows.QTT_Controlled = SumQTT_Controlled
    Me.DeliveryNoteInRows.Save()

    ' The header starts as controlled and is cleared at the first row whose QTT differs from
    ' QTT_Controlled: QTT 5 against 5 passes, but 5 against 4 sets False.
    Me.DeliveryNoteInRows.DeliveryNoteInHeader.IsControlled = True
    For Each DeliveryNoteInRows As DeliveryNoteInRows In Me.DeliveryNoteInRows.DeliveryNoteInHeader.DeliveryNoteInrows
      If DeliveryNoteInRows.QTT <> DeliveryNoteInRows.QTT_Controlled Then
        Me.DeliveryNoteInRows.DeliveryNoteInHeader.IsControlled = False
        Exit For
      End If
    Next
    Me.DeliveryNoteInRows.DeliveryNoteInHeader.Save()
    ' The commit runs only when the session is not already saving objects, so a commit in progress
    ' finishes the work.
    If Not Session.IsObjectsSaving Then Session.CommitTransaction()
  End Sub

End Class
