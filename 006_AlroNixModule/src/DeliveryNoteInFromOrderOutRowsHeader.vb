' Persistent header record that groups DeliveryNoteInFromOrderOutRowsRows children through a
' one-to-many XPO association. It stores an OrderOutHeader reference, a DeliveryNoteInType that
' must be set before saving, and a creation date. The appearance rule's criterion "1=1" always
' holds, so the OrderOutHeader editor is disabled in every view and that reference can only be
' filled from code. The class is hidden from navigation and cannot be created from the UI.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), _
 Appearance("Disable OrderOutHeader", AppearanceItemType.ViewItem, "1=1", TargetItems:="OrderOutHeader", Enabled:=False)> _
Partial Public Class DeliveryNoteInFromOrderOutRowsHeader
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
#Region "Field"
    Private _OrderOutHeader As OrderOutHeader
    Private _DeliveryNoteInType As DeliveryNoteInType
    Private _DateCreated As DateTime
#End Region
#Region "Properties"
    ''' <summary>
    ''' The association name must match the one on
    ''' DeliveryNoteInFromOrderOutRowsRows.DeliveryNoteInFromOrderOutRowsHeader exactly, or XPO
    ''' cannot pair the two ends; GetCollection returns the session-managed list of children for
    ''' that link.
    ''' </summary>
    <Association("DeliveryNoteInFromOrderOutRowsHeader-DeliveryNoteInFromOrderOutRowsRows")> _
    <VisibleInListView(False)> _
    Public ReadOnly Property DeliveryNoteInFromOrderOutRowsRows() As XPCollection(Of DeliveryNoteInFromOrderOutRowsRows)
        Get
            Return GetCollection(Of DeliveryNoteInFromOrderOutRowsRows)("DeliveryNoteInFromOrderOutRowsRows")
        End Get
    End Property
    Public Property OrderOutHeader() As OrderOutHeader
        Get
            Return _OrderOutHeader
        End Get
        Set(ByVal value As OrderOutHeader)
            SetPropertyValue(Of OrderOutHeader)("OrderOutHeader", _OrderOutHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' Validation blocks saving while this is Nothing; the rule runs only in the Save context.
    ''' </summary>
    <RuleRequiredField("DeliveryNoteInFromOrderOutRowsHeader.DeliveryNoteInType", DefaultContexts.Save)> _
    Public Property DeliveryNoteInType() As DeliveryNoteInType
        Get
            Return _DeliveryNoteInType
        End Get
        Set(ByVal value As DeliveryNoteInType)
            SetPropertyValue(Of DeliveryNoteInType)("DeliveryNoteInType", _DeliveryNoteInType, value)
        End Set
    End Property
    ''' <summary>
    ''' AfterConstruction assigns nothing here, so a new header keeps DateTime.MinValue until code
    ''' sets it.
    ''' </summary>
    Public Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateCreated", _DateCreated, value)
        End Set
    End Property
#End Region
End Class
