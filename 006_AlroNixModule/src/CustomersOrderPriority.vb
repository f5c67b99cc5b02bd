' Persistent XPO row that ties a customer order to a product, with a delivery deadline and a
' minimum order quantity and unit. The deadline is held both in days and in weeks. Setting
' DeadlineDay recomputes DeadlineWeek during ordinary edits, but not while the session is loading
' or saving objects. DisplayName, the default property, shows the linked order's FullName.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraScheduler
Imports DevExpress.Xpo
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.Persistent.Validation.ValidationResult
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.LookAndFeel
Imports DevExpress.ExpressApp.DemoData
Imports DevExpress.ExpressApp.Demos
Imports DevExpress.ExpressApp.Security

''' <summary>
''' Not listed in navigation and not offered by the New action, so these rows are created and
''' reached through related objects.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DefaultProperty("DisplayName")>
    Public Class CustomersOrderPriority
        Inherits BaseObject

        Public Sub New(ByVal session As Session)
            MyBase.New(session)
        End Sub

        ''' <summary>
        ''' Carries no Association attribute, so it is stored as a plain reference and is not one
        ''' end of an XPO association.
        ''' </summary>
        Private _CustomersOrder As CustomersOrder
        'COPy Azonosítója
        Public Property CustomersOrder() As CustomersOrder
            Get
                Return _CustomersOrder
            End Get
            Set(value As CustomersOrder)
                SetPropertyValue("CustomersOrder", _CustomersOrder, value)
            End Set
        End Property

        Private _RowIndex As Long
        'Sorszám
        Public Property RowIndex() As Long
            Get
                Return _RowIndex
            End Get
            Set(value As Long)
                SetPropertyValue("RowIndex", _RowIndex, value)
            End Set
        End Property

        ''' <summary>
        ''' One end of the Products-CustomersOrderPriority association; the matching end must be
        ''' declared on Products under the same name.
        ''' </summary>
        Private _Products As Products
        'Product
        <Association("Products-CustomersOrderPriority", GetType(Products))>
        Public Property Products() As Products
            Get
                Return _Products
            End Get
            Set(value As Products)
                SetPropertyValue("Products", _Products, value)
            End Set
        End Property

        Private _DeadlineDay As Long
        'Szállítási határidő Nap
        Public Property DeadlineDay() As Long
            Get
                Return _DeadlineDay
            End Get
            Set(value As Long)
                SetPropertyValue("DeadlineDay", _DeadlineDay, value)
                'Tetőzésnél kell,hogy ne fusson le a kalkuláció
                If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                    ' DeadlineWeek is the day count rounded up to whole weeks. 14 days gives 14 /
                    ' 7 = 2, 10 days gives 10 \ 7 + 1 = 2, and 0 days gives 0. Because the
                    ' recalculation is skipped while loading or saving, a stored week value is
                    ' kept as read even if it disagrees with the day count.
                    If value Mod 7 = 0 Then
                        ' The division is exact here, so converting the Double quotient back to
                        ' Long loses nothing.
                        DeadlineWeek = CLng(value / 7)
                    Else
                        DeadlineWeek = value \ 7 + 1
                    End If
            End If
        End Set
    End Property

        ''' <summary>
        ''' Setting weeks directly does not update DeadlineDay; the link runs from days to weeks
        ''' only.
        ''' </summary>
        Private _DeadlineWeek As Long
        'Szállítási határidő Hét
        Public Property DeadlineWeek() As Long
            Get
                Return _DeadlineWeek
            End Get
            Set(value As Long)
                SetPropertyValue("DeadlineWeek", _DeadlineWeek, value)
            End Set
        End Property

    Private _MinOrderQTT As Double
    'Minimális rendelési egység
    Public Property MinOrderQTT() As Double
        Get
            Return _MinOrderQTT
        End Get
        Set(value As Double)
            SetPropertyValue("MinOrderQTT", _MinOrderQTT, value)
        End Set
    End Property

    Private _MinOrderUnit As Units
    'Orderunit
    Public Property MinOrderUnit() As Units
        Get
            Return _MinOrderUnit
        End Get
        Set(value As Units)
            SetPropertyValue("MinOrderUnit", _MinOrderUnit, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string rather than Nothing when no order is linked, so captions and lookups
    ''' get text in both cases.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
            Get
            If Me.CustomersOrder IsNot Nothing Then
                    Return Me.CustomersOrder.FullName
                Else
                    Return ""
                End If
            End Get
        End Property

    End Class
