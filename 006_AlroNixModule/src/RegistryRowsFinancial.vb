' Persistent financial row of a registry header that stores a gross amount, a VAT code and a note,
' and derives the VAT and net parts from them. Its VAT date is kept in step with the header's
' F_DateVAT both ways: assigning a header copies the header date onto the row, and setting the row
' date pushes it back to the header. Both directions skip the copy while the session is loading or
' saving objects, so reading rows from storage never rewrites header data.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Save and delete actions stay enabled only while the header's current workflow step has financial
''' type 1 or 5; the second rule locks the fields once the header's remaining gross amount reaches
''' zero.
''' </summary>
<Appearance("Disable actions if currentstep is not eCheckVAT", AppearanceItemType:="Action", Criteria:="not (RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType in (1,5))", TargetItems:="Save;SaveAndNew;SaveAndClose;Delete", Enabled:=False, Context:="Any")>
<Appearance("Disable all properties", TargetItems:="RegistryHeader;BruttoAmount;Note;VAT", Criteria:="RegistryHeader.BruttoAmountRemaining = 0", Enabled:=False, Context:="DetailView")>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class RegistryRowsFinancial
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If (Not IsLoading) Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' Or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
        If Not Me.RegistryHeader Is Nothing Then
        End If
        ' New rows always start as not ready for book entry.
        F_ReadyforBookEntryRows = False
    End Sub

    Private _RegistryHeader As RegistryHeader
    <Association("RegistryHeader-RegistryRowsFinancial", GetType(RegistryHeader))>
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
            ' Only user-driven assignments copy the date, so loading or saving does not overwrite
            ' DateVAT.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Not value Is Nothing Then
                If IsDate(Me.RegistryHeader.F_DateVAT) Then
                    'Refresh DateVAT
                    DateVAT = Me.RegistryHeader.F_DateVAT
                End If
            End If
        End Set
    End Property
    Private _BruttoAmount As Double
    <RuleRequiredField("RegistryRows-BruttoAmount", DefaultContexts.Save)>
    Public Property BruttoAmount() As Double
        Get
            Return _BruttoAmount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BruttoAmount", _BruttoAmount, value)
        End Set
    End Property
    Private _Note As String
    ''' <summary>
    ''' Size -1 maps the note to an unlimited-length text column.
    ''' </summary>
    <Size(-1)>
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property
    Private _VAT As VAT
    ''' <summary>
    ''' ImmediatePostData posts a VAT change at once, so the view refreshes VATAmount and
    ''' NettoAmount straight away.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancial.VAT", DefaultContexts.Save), ImmediatePostData(True)>
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property
    'Importo Iva
    Public ReadOnly Property VATAmount() As Double
        Get
            If Not Me.VAT Is Nothing Then
                ' Extracts the VAT share already contained in the gross amount: gross 122 at 22%
                ' gives 122 / 122 * 22 = 22, and gross 100 gives 18.03.
                Dim CalcSpecial As Double = Me.BruttoAmount / (100 + Me.VAT.KeyValuePercent) * Me.VAT.KeyValuePercent
                ' Rounds to whole units, with .5 going up, so 18.03 becomes 18.
                CalcSpecial = Math.Round(CalcSpecial, 0, MidpointRounding.AwayFromZero)
                Return CalcSpecial
            Else
                Return 0
            End If
        End Get
    End Property
    'Importo Netto
    Public ReadOnly Property NettoAmount() As Double
        Get
            If Not Me.VAT Is Nothing Then
                ' Net is gross minus the rounded VAT, so gross 100 at 22% gives 82. With no VAT
                ' set, the property returns the Double default of 0.
                Return Me.BruttoAmount - Me.VATAmount
            Else
            End If
        End Get
    End Property

    Private _DateVAT As Date
    Public Property DateVAT() As Date
        Get
            Return _DateVAT
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateVAT", _DateVAT, value)
            ' Compares before assigning, so the header is written only when its date actually
            ' differs.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading And Not Me.RegistryHeader Is Nothing Then
                'Refresh DateVAT
                If Me.RegistryHeader.F_DateVAT <> value Then Me.RegistryHeader.F_DateVAT = value
            End If
        End Set
    End Property

    Private _F_ReadyforBookEntryRows As Boolean
    Public Property F_ReadyforBookEntryRows() As Boolean
        Get
            Return _F_ReadyforBookEntryRows
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("F_ReadyforBookEntryRows", _F_ReadyforBookEntryRows, value)
        End Set
    End Property
End Class
