' Non-persistent input object for recording immovable costs against contracts. It holds the chosen
' unique object plus costing fields such as controlling, cost holder, cost place, job number,
' payment option and invoice period. Contracts lists the Ready or Signed contracts of the chosen
' unique object.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp
Imports System.ComponentModel
''' <summary>
''' NonPersistent means instances are never stored, and the navigation and creatable flags keep it
''' out of menus and the New action.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent()>
Public Class ImmovablesCostRecordContactRow
    Inherits BaseObject

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Public ReadOnly Property Contracts() As XPCollection(Of Contracts)
        Get
            ' Returns Nothing until UniqueObjects is set, and builds a fresh collection on every
            ' read.
            If Not UniqueObjects Is Nothing Then
                Return New XPCollection(Of Contracts)(Session, XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "State in ('Ready','Signed') and UniqueObjects=?", UniqueObjects))
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Hidden from editors; it is set by code and drives the Contracts list.
    ''' </summary>
    <Browsable(False)>
    Public Property UniqueObjects As UniqueObjects

    Public Property Controlling As Controlling
    Public Property CostHolder As CostHolder
    Public Property CostPlace As CostPlace
    Public Property JobNumberObjects As JobNumberObjects
    Public Property ShortName As String
    Public Property DateExecution As DateTime
    Public Property PaymentOption As PaymentOption
    Public Property InvoicePeriod As String
End Class
