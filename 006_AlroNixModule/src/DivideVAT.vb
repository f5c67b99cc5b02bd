' Holds the inputs for splitting a financial registry row's VAT in a dialog: a percentage of the
' row's gross amount, the resulting gross amount, VAT type, VAT date and a note. The object is not
' stored, and its gross amount is recomputed from the linked row whenever the percentage changes.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Hidden from navigation and from new-object menus, so it is reached through code rather than
''' menus.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent> _
Public Class DivideVAT
    Inherits BaseObject

    Public Sub New(Session As DevExpress.Xpo.Session)
        MyBase.New(Session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Defaults VAT and VAT date from the linked row only when a row is already assigned at
        ' construction; otherwise both keep their defaults.
        If RegistryRowsFinancial IsNot Nothing Then
            VAT = RegistryRowsFinancial.VAT
            DateVAT = RegistryRowsFinancial.DateVAT
        End If
    End Sub

    ''' <summary>
    ''' Linked source row, hidden from the UI but read by AmountPercent's setter, so it must be
    ''' assigned before the percentage is edited.
    ''' </summary>
    <Browsable(False)> _
    Public Property RegistryRowsFinancial() As RegistryRowsFinancial
        Get
            Return _RegistryRowsFinancial
        End Get
        Set(ByVal value As RegistryRowsFinancial)
            SetPropertyValue(Of RegistryRowsFinancial)("RegistryRowsFinancial", _RegistryRowsFinancial, value)
        End Set
    End Property
    Private _RegistryRowsFinancial As RegistryRowsFinancial

    ''' <summary>
    ''' Saving fails validation outside 0 to 99; ImmediatePostData posts each edit at once so the UI
    ''' shows the new BruttoAmount.
    ''' </summary>
    <RuleRange("DivideVAT-AmountPercent", DefaultContexts.Save, 0, 99)> _
    <ImmediatePostData> _
    Public Property AmountPercent() As Double
        Get
            Return _AmountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountPercent", _AmountPercent, value)
            ' Skips the recalculation while the session loads or saves; otherwise a row gross of
            ' 1000 and a value of 25 gives 1000 * 0.25 = 250.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                BruttoAmount = RegistryRowsFinancial.BruttoAmount * (value / 100)
            End If
        End Set
    End Property
    Private _AmountPercent As Double

    Public Property BruttoAmount() As Double
        Get
            Return _BruttoAmount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BruttoAmount", _BruttoAmount, value)
        End Set
    End Property
    Private _BruttoAmount As Double


    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property
    Private _VAT As VAT

    Public Property DateVAT() As DateTime
        Get
            Return _DateVAT
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateVAT", _DateVAT, value)
        End Set
    End Property
    Private _DateVAT As DateTime

    ''' <summary>
    ''' Size(-1) allows a note of unlimited length.
    ''' </summary>
    <Size(-1)> _
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property
    Private _Note As String

End Class
