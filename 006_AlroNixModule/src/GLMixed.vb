' Extends GLHeader into a mixed ledger document with an attached file and a set of non-persistent
' row_ inputs used in the detail view. New documents get the eGLMixed type and an execution time
' from GeneralFunction.GetSQLTime, and deleting a document also deletes its GLRows. Choosing a
' partner group copies its connect info, customer and partner type into the row_ fields, and
' resetting the partner type to eNotSet clears the transaction type. Appearance rules hide editing
' actions and row_ inputs while IsEditable is False, hide aMakeEditable while it is True, and hide
' the group and transaction type until a partner type is set.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions, NavigationItem("FinancialTransactions")> _
<Appearance("Hide GLMixedVC Actions when IsEditable=False", AppearanceItemType:="Action", Criteria:="IsEditable=False", TargetItems:="aToTable_GLMixed; aToTableD_GLMixed; aBackToRowEdit_GLMixed; aFinal_GLMixed; aFinalAndNew_GLMixed", Context:="DetailView", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
<Appearance("Hide GLMixedVC Actions when IsEditable=True", AppearanceItemType:="Action", Criteria:="IsEditable=True", TargetItems:="aMakeEditable_GLMixed", Context:="DetailView", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
<Appearance("Hide GLMixed property when IsEditable=False", AppearanceItemType:="ViewItem", Criteria:="IsEditable=False", TargetItems:="row_PartnerType;row_PCIGroup;row_TransactionType", Context:="DetailView", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
<Appearance("Hide GLMixed property when row_PartnerType='eNotSet'", AppearanceItemType:="ViewItem", Criteria:="row_PartnerType='eNotSet'", TargetItems:="row_PCIGroup;row_TransactionType", Context:="DetailView", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
Public Class GLMixed
    Inherits GLHeader
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Applies the defaults only to an object not yet saved, so the document type and date are
        ' set once at creation.
        If Session.IsNewObject(Me) Then
            Me.GLDocumentType = eGLDocumentType.eGLMixed
            Me.DateExecution = GeneralFunction.GetSQLTime(Session)
        End If
    End Sub

    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()
        ' Deletes the GLRows objects in the same session, so the rows go together with the
        ' document.
        Session.Delete(Me.GLRows)
    End Sub

    Private _DocumentFile As DevExpress.Persistent.BaseImpl.FileData
    Public Property DocumentFile() As DevExpress.Persistent.BaseImpl.FileData
        Get
            Return _DocumentFile
        End Get
        Set(ByVal Value As DevExpress.Persistent.BaseImpl.FileData)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.FileData)("DocumentFile", _DocumentFile, Value)
        End Set
    End Property
    ''' <summary>
    ''' ImmediatePostData sends each change to the object at once, so the eNotSet appearance rule
    ''' and the reset below take effect while the user is editing.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False), ImmediatePostData()>
    Public Property row_PartnerType As ePartnerType
        Get
            Return _row_PartnerType
        End Get
        Set(ByVal Value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("row_PartnerType", _row_PartnerType, Value)
            ' Skipped during load and save, so only edits made by the user or by code reset the
            ' transaction type.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                Select Case (Value)
                    Case ePartnerType.eNotSet
                        row_TransactionType = eTransactionType.eNotSet
                End Select
            End If
        End Set
    End Property
    ''' <summary>
    ''' Starts at eNotSet, so a new detail view hides the group and transaction type until a partner
    ''' type is picked.
    ''' </summary>
    Dim _row_PartnerType As ePartnerType = ePartnerType.eNotSet
    ''' <summary>
    ''' The lookup shows only PCIGroups with this document's CustomersFrom, the chosen
    ''' row_PartnerType, BallanceState 0 and a non-null CurrencyName_Account.
    ''' </summary>
    <NonPersistent()>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom' and PartnerType='@This.row_PartnerType'  and BallanceState=0 and isnull(CurrencyName_Account)=False ")>
    <VisibleInListView(False), ImmediatePostData(True)> _
    Public Property row_PCIGroup As PCIGroup
        Get
            Return _row_PCIGroup
        End Get
        Set(ByVal Value As PCIGroup)
            SetPropertyValue(Of PCIGroup)("row_PCIGroup", _row_PCIGroup, Value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                ' Clearing the group to Nothing leaves the copied fields as they were. Assigning
                ' row_PartnerType here reruns its setter, so a group whose partner type is eNotSet
                ' also resets row_TransactionType.
                If Not Value Is Nothing Then
                    row_ConnectInfo = Value.ConnectInfo
                    row_Customer = Value.Customers
                    row_PartnerType = Value.PartnerType

                End If
            End If
        End Set
    End Property
    Dim _row_PCIGroup As PCIGroup
    <NonPersistent()>
    <VisibleInListView(False)>
    Public Property row_TransactionType As eTransactionType
        Get
            Return _row_TransactionType
        End Get
        Set(ByVal Value As eTransactionType)
            SetPropertyValue(Of eTransactionType)("row_TransactionType", _row_TransactionType, Value)
        End Set
    End Property
    Dim _row_TransactionType As eTransactionType = eTransactionType.eNotSet
End Class
