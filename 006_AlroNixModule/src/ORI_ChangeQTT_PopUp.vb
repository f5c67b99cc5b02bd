' Holds the values of a quantity-change dialog for one OrderInRows record in a non-persistent
' object, so nothing entered here is written to the database. QTT is the only number the user can
' edit. The appearance rules below keep QTT_Storaged and QTT_Storaged_Will visible but read-only.
' The linked OrderInRows also supplies the audit trail exposed at the end, which is empty until
' that reference is set.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.Windows.Forms


<DefaultClassOptions, NavigationItem(False), CreatableItem(False), NonPersistent>
<Appearance("ORI_ChangeQTT_PopUp - Disable QTT_Storaged_Will;QTT_Storaged all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="QTT_Storaged_Will;QTT_Storaged", Enabled:=False)>
<Appearance("ORI_ChangeQTT_PopUp - Hide OrderInRows all time", Enabled:=False, Context:="DetailView", Criteria:="1=1", TargetItems:="OrderInRows")>
Public Class ORI_ChangeQTT_PopUp
    Inherits BaseObject
    ' Inherits BaseObject' in v15.1.4+
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            ' SetPropertyValue stores the value and raises the change notification that refreshes
            ' bound editors and re-runs appearance rules.
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property


    Dim _QTT_Storaged_Will As Double
    Public Property QTT_Storaged_Will() As Double
        Get
            Return _QTT_Storaged_Will
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Storaged_Will", _QTT_Storaged_Will, value)

        End Set
    End Property


    Dim _OrderInRows As OrderInRows
    Public Property OrderInRows() As OrderInRows
        Get
            Return _OrderInRows
        End Get
        Set(ByVal value As OrderInRows)
            SetPropertyValue("OrderInRows", _OrderInRows, value)
        End Set
    End Property

    Dim _QTT_Storaged As Double
    Public Property QTT_Storaged() As Double
        Get
            Return _QTT_Storaged
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT_Storaged", _QTT_Storaged, value)
        End Set
    End Property


    ''' <summary>
    ''' Asks the XAF audit API for the change records of the linked OrderInRows and builds a fresh
    ''' collection on each read. Returns Nothing while no row is linked.
    ''' </summary>
    Public ReadOnly Property AuditDataItemPersistent_Collection() As XPCollection(Of AuditDataItemPersistent)
        Get
            If Not OrderInRows Is Nothing Then
                Dim theReturn As XPCollection(Of AuditDataItemPersistent)
                theReturn = DevExpress.Persistent.BaseImpl.AuditedObjectWeakReference.GetAuditTrail(Session, OrderInRows)

                Return theReturn
            End If

            Return Nothing
        End Get
    End Property
End Class
