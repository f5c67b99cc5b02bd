' Holds bulk-change settings for asset handling as an XPO object built on a session but kept out
' of the database. Most properties store through SetPropertyValue, so the UI is told when they
' change. The one link between properties is that setting AssetsHandlingStatus copies that
' status's QueueIndex into QueueIndex. Setting the status after QueueIndex therefore overwrites
' whatever was typed into QueueIndex. The rest, including the trailing auto-properties, are
' independent values.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel

''' <summary>
''' Bulk-change parameters held only in memory, because NonPersistent means nothing is written
''' to the database. Each value sits beside a Boolean property.
''' </summary>
<DefaultClassOptions> _
 <NavigationItem(False)> _
 <CreatableItem(False)> _
<NonPersistent()> _
Public Class AssetsHandlingGroupChange
    Inherits BaseObject
    ''' <summary>
    ''' XPO objects derived from BaseObject must be built with a Session, even when they are never
    ''' saved.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' New instances get their starting values here; with no extra code, Booleans start False,
    ''' QueueIndex 0 and the strings and status Nothing.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Hidden from the UI and filled from the chosen status.
    ''' </summary>
    <Browsable(False)> _
    Public Property QueueIndex As Long
        Get
            Return _QueueIndex
        End Get
        Set(value As Long)
            ' SetPropertyValue assigns the backing field and raises a change notification only
            ' when the new value differs from the stored one.
            SetPropertyValue("QueueIndex", _QueueIndex, value)
        End Set
    End Property

    Public Property AssetsHandlingStatus As AssetsHandlingStatus
        Get
            Return _AssetsHandlingStatus
        End Get
        Set(value As AssetsHandlingStatus)
            ' The status notification fires before QueueIndex is updated, so a listener reacting
            ' to it still sees the old index.
            SetPropertyValue("AssetsHandlingStatus", _AssetsHandlingStatus, value)

            ' Choosing a status overwrites QueueIndex. Clearing the status keeps the previous
            ' index.
            If value IsNot Nothing Then
                ' Example: choosing a status whose QueueIndex is 5 sets QueueIndex to 5. Setting
                ' QueueIndex to 7 afterwards leaves the status unchanged, so the two can differ.
                ' The number is copied once, so a later change on the status object is not
                ' followed.
                Me.QueueIndex = value.QueueIndex
            End If

        End Set
    End Property

    Public Property IsQueueIndex As Boolean
        Get
            Return _IsQueueIndex
        End Get
        Set(value As Boolean)
            ' Nothing here ties this flag to QueueIndex or the status; both can be set in any
            ' combination.
            SetPropertyValue("IsQueueIndex", _IsQueueIndex, value)
        End Set
    End Property

    ''' <summary>
    ''' Unlimited size, so the note editor has no length cap.
    ''' </summary>
    <DevExpress.Xpo.Size(SizeAttribute.Unlimited)>
    Public Property AssetsHandling_Note_Customers As String
        Get
            Return _AssetsHandling_Note_Customers
        End Get
        Set(value As String)
            ' Nothing and empty strings are stored as given, with no trimming or checks.
            SetPropertyValue("AssetsHandling_Note_Customers", _AssetsHandling_Note_Customers, value)
        End Set
    End Property

    Public Property IsAssetsHandling_Note_Customers As Boolean
        Get
            Return _IsAssetsHandling_Note_Customers
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsAssetsHandling_Note_Customers", _IsAssetsHandling_Note_Customers, value)
        End Set
    End Property

    ''' <summary>
    ''' Same unlimited length as the customer note.
    ''' </summary>
    <DevExpress.Xpo.Size(SizeAttribute.Unlimited)>
    Public Property AssetsHandling_Note_Invoice As String
        Get
            Return _AssetsHandling_Note_Invoice
        End Get
        Set(value As String)
            SetPropertyValue("AssetsHandling_Note_Invoice", _AssetsHandling_Note_Invoice, value)
        End Set
    End Property

    Public Property IsAssetsHandling_Note_Invoice As Boolean
        Get
            Return _IsAssetsHandling_Note_Invoice
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsAssetsHandling_Note_Invoice", _IsAssetsHandling_Note_Invoice, value)
        End Set
    End Property

    Public Property NoAssetsHandlingModifies As Boolean
        Get
            Return _NoAssetsHandlingModifies
        End Get
        Set(value As Boolean)
            ' This flag and NoAssetsHandling are stored separately; setting one never changes the
            ' other.
            SetPropertyValue("NoAssetsHandlingModifies", _NoAssetsHandlingModifies, value)
        End Set
    End Property

    Public Property NoAssetsHandling As Boolean
        Get
            Return _NoAssetsHandling
        End Get
        Set(value As Boolean)
            SetPropertyValue("NoAssetsHandling", _NoAssetsHandling, value)
        End Set
    End Property

    Public Property AktivModifies As Boolean
        Get
            Return _AktivModifies
        End Get
        Set(value As Boolean)
            ' AktivModifies and IsActive are likewise independent; no rule here keeps them
            ' consistent.
            SetPropertyValue("AktivModifies", _AktivModifies, value)
        End Set
    End Property

    Public Property IsActive As Boolean
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsActive", _IsActive, value)
        End Set
    End Property

    ''' <summary>
    ''' Plain auto-properties raise no property-changed notification when set in code, unlike
    ''' the properties above.
    ''' </summary>
    Public Property IsAssetsHandling_InvoiceHeader As Boolean

    ''' <summary>
    ''' Also a plain auto-property, so a change made in code does not refresh the UI.
    ''' </summary>
    Public Property IsAssetsHandling_InvoiceHeader_Modifies As Boolean

    ''' <summary>
    ''' Backing fields for the notifying properties; they are read and written only through those
    ''' properties.
    ''' </summary>
    Private _QueueIndex As Long

    Private _AssetsHandlingStatus As AssetsHandlingStatus

    Private _IsQueueIndex As Boolean

    Private _AssetsHandling_Note_Customers As String

    Private _IsAssetsHandling_Note_Customers As Boolean

    Private _AssetsHandling_Note_Invoice As String

    Private _IsAssetsHandling_Note_Invoice As Boolean

    Private _NoAssetsHandlingModifies As Boolean

    Private _NoAssetsHandling As Boolean

    Private _AktivModifies As Boolean

    Private _IsActive As Boolean

    ''' <summary>
    ''' Auto-properties like the invoice-header pair, so setting them in code raises no change
    ''' notification.
    ''' </summary>
    Public Property IsLateChargeModifies As Boolean

    Public Property IsLateCharge As Boolean
End Class
