' Defines a hierarchical XPO business object for controlling categories, plus a per-year child
' object that maps an account year to charts of accounts. Each Controlling node records its place
' in the tree as up to five level references, Controlling1 to Controlling5, which ReconfigureGroup
' rebuilds from the Parent chain every time the node is saved. OnSaving and OnDeleting keep the
' IsParent flag in step with whether a node has children. GetChartOfAccounts starts from the
' node's own default chart and then prefers the ControllingYear row for the requested year. The
' choices on those rows are limited to charts of the same year and must have no children.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Persistent category node that inherits Parent and Children from HCategory, so every tree walk in
''' this class goes through those members.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("FinancialStock")>
Public Class Controlling
    Inherits HCategory

#Region "Enkapsulálás..."
#Region "CustomFields"
    ''' <summary>
    ''' Default chart that GetChartOfAccounts returns for non-reinvoice requests when no
    ''' ControllingYear row has the requested year; it is hidden from the UI.
    ''' </summary>
    Private _ChartOfAccounts As ChartOfAccounts
    <Browsable(False)> _
    Public Property ChartOfAccounts() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property

    ''' <summary>
    ''' Default chart that GetChartOfAccounts returns for reinvoice requests when no ControllingYear
    ''' row has the requested year.
    ''' </summary>
    Private _ChartOfAccounts2 As ChartOfAccounts
    <Browsable(False)> _
    Public Property ChartOfAccounts2() As ChartOfAccounts
        Get
            Return _ChartOfAccounts2
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts2", _ChartOfAccounts2, value)
        End Set
    End Property

    Private _IsCOCRequired As Boolean = True
    Public Property IsCOCRequired() As Boolean
        Get
            Return _IsCOCRequired
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsCOCRequired", _IsCOCRequired, value)
        End Set
    End Property

    Private _COCAboveAmount As Double
    Public Property COCAboveAmount() As Double
        Get
            Return _COCAboveAmount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("COCAboveAmount", _COCAboveAmount, value)
        End Set
    End Property

    ''' <summary>
    ''' Kept in sync with Children by OnSaving, which sets or clears it across all nodes, and by
    ''' OnDeleting, which clears it on a parent losing its last child.
    ''' </summary>
    Private _IsParent As Boolean = False
    Public Property IsParent() As Boolean
        Get
            Return _IsParent
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsParent", _IsParent, value)
        End Set
    End Property

    ''' <summary>
    ''' New objects get eNotSet in the constructor; InContrlollingSet and OutContrlollingSet
    ''' overwrite it for a whole subtree.
    ''' </summary>
    Private _Controllingdirection As eControllingDirection
    Public Property Controllingdirection() As eControllingDirection
        Get
            Return _Controllingdirection
        End Get
        Set(ByVal value As eControllingDirection)
            SetPropertyValue(Of eControllingDirection)("Controllingdirection", _Controllingdirection, value)
        End Set
    End Property

    Private _IsReInvoiceReason As Boolean = False
    Public Property IsReInvoiceReason() As Boolean
        Get
            Return _IsReInvoiceReason
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsReInvoiceReason", _IsReInvoiceReason, value)
        End Set
    End Property


    Private _ReInvoiceDescription As String
    Public Property ReInvoiceDescription() As String
        Get
            Return _ReInvoiceDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ReInvoiceDescription", _ReInvoiceDescription, value)
        End Set
    End Property

    Private _TechnicalContractLimit As Double
    Public Property TechnicalContractLimit() As Double
        Get
            Return _TechnicalContractLimit
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TechnicalContractLimit", _TechnicalContractLimit, value)
        End Set
    End Property

    ''' <summary>
    ''' Controlling1 to Controlling5 hold the ancestor path from the top level down and are filled
    ''' by ReconfigureGroup, never by the setters in this class.
    ''' </summary>
    Private _Controlling1 As Controlling
    Public Property Controlling1() As Controlling
        Get
            Return _Controlling1
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling1", _Controlling1, value)
        End Set
    End Property

    Private _Controlling2 As Controlling
    Public Property Controlling2() As Controlling
        Get
            Return _Controlling2
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling2", _Controlling2, value)
        End Set
    End Property

    Private _Controlling3 As Controlling
    Public Property Controlling3() As Controlling
        Get
            Return _Controlling3
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling3", _Controlling3, value)
        End Set
    End Property

    Private _Controlling4 As Controlling
    Public Property Controlling4() As Controlling
        Get
            Return _Controlling4
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling4", _Controlling4, value)
        End Set
    End Property

    Private _Controlling5 As Controlling
    Public Property Controlling5() As Controlling
        Get
            Return _Controlling5
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling5", _Controlling5, value)
        End Set
    End Property

    Private _IsAdvancePayment As Boolean
    Public Property IsAdvancePayment() As Boolean
        Get
            Return _IsAdvancePayment
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsAdvancePayment", _IsAdvancePayment, value)
        End Set
    End Property

    Private _IsEstateStatistics As Boolean
    Public Property IsEstateStatistics() As Boolean
        Get
            Return _IsEstateStatistics
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEstateStatistics", _IsEstateStatistics, value)
        End Set
    End Property


    ''' <summary>
    ''' Edits the inherited Parent through a typed property, so its lookup can be restricted by
    ''' CollectionOfControlling.
    ''' </summary>
    <DataSourceProperty("CollectionOfControlling")> _
    <NonPersistent()> _
    Public Property ParentObject() As Controlling
        Get
            Return CType(Parent, Controlling)
        End Get
        Set(ByVal value As Controlling)
            Parent = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps only the most recently built lookup collection.
    ''' </summary>
    Private _CollectionOfControlling As XPCollection(Of Controlling)
    <VisibleInListView(False)> _
    <VisibleInDetailView(False)> _
    <VisibleInLookupListView(False)> _
    <Browsable(False)> _
    <NonPersistent()> _
    Private ReadOnly Property CollectionOfControlling() As XPCollection(Of Controlling)
        Get
            ' Lookup source for ParentObject. It excludes this object and its descendants, and a
            ' new collection is built on every read.
            Dim ids As New System.Collections.Generic.List(Of Object)()
            JobNumberObjects.AddDescendantOids(Me, ids)
            _CollectionOfControlling = New XPCollection(Of Controlling)(Session, New NotOperator(New InOperator("Oid", ids)))
            Return _CollectionOfControlling
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the level references of _Controlling from its Parent chain, saves it and commits
    ''' only when _WithCommit is True; _ObjectSpace is only touched in that case, so OnSaving can
    ''' pass Nothing.
    ''' </summary>
    Public Sub ReconfigureGroup(ByVal _ObjectSpace As XPObjectSpace, ByVal _Controlling As Controlling, ByVal _WithCommit As Boolean)
        Dim p_tmpController5 As Controlling = Nothing
        Dim p_tmpController4 As Controlling = Nothing
        Dim p_tmpController3 As Controlling = Nothing
        Dim p_tmpController2 As Controlling = Nothing
        Dim p_tmpController1 As Controlling = Nothing

        ' Climbs at most five ancestors. Each Parent is cast to Controlling, so every ancestor
        ' must be a Controlling or Nothing.
        p_tmpController1 = CType(_Controlling.Parent, Controlling)
        If p_tmpController1 IsNot Nothing Then
            p_tmpController2 = CType(p_tmpController1.Parent, Controlling)
            If p_tmpController2 IsNot Nothing Then
                p_tmpController3 = CType(p_tmpController2.Parent, Controlling)
                If p_tmpController3 IsNot Nothing Then
                    p_tmpController4 = CType(p_tmpController3.Parent, Controlling)
                    If p_tmpController4 IsNot Nothing Then
                        p_tmpController5 = CType(p_tmpController4.Parent, Controlling)
                    End If
                End If
            End If
        End If

        ' The deepest ancestor found picks the branch. Example: C under B under A, where A has no
        ' parent, gives p1=B, p2=A, p3=Nothing, so Controlling1=A, Controlling2=B, Controlling3=C
        ' and the rest Nothing.
        If p_tmpController5 IsNot Nothing Then
            ' With five ancestors, every slot holds an ancestor and the node itself appears in
            ' none; anything above the fifth ancestor is dropped. The fields are written directly,
            ' so SetPropertyValue change notification is not raised for them.
            _Controlling._Controlling1 = p_tmpController5
            _Controlling._Controlling2 = p_tmpController4
            _Controlling._Controlling3 = p_tmpController3
            _Controlling._Controlling4 = p_tmpController2
            _Controlling._Controlling5 = p_tmpController1
        ElseIf p_tmpController4 IsNot Nothing Then
            _Controlling._Controlling1 = p_tmpController4
            _Controlling._Controlling2 = p_tmpController3
            _Controlling._Controlling3 = p_tmpController2
            _Controlling._Controlling4 = p_tmpController1
            ' With four ancestors, the node itself fills the last slot.
            _Controlling._Controlling5 = _Controlling
        ElseIf p_tmpController3 IsNot Nothing Then
            _Controlling._Controlling1 = p_tmpController3
            _Controlling._Controlling2 = p_tmpController2
            _Controlling._Controlling3 = p_tmpController1
            _Controlling._Controlling4 = _Controlling
            _Controlling._Controlling5 = Nothing
        ElseIf p_tmpController2 IsNot Nothing Then
            _Controlling._Controlling1 = p_tmpController2
            _Controlling._Controlling2 = p_tmpController1
            _Controlling._Controlling3 = _Controlling
            _Controlling._Controlling4 = Nothing
            _Controlling._Controlling5 = Nothing
        ElseIf p_tmpController1 IsNot Nothing Then
            _Controlling._Controlling1 = p_tmpController1
            _Controlling._Controlling2 = _Controlling
            _Controlling._Controlling3 = Nothing
            _Controlling._Controlling4 = Nothing
            _Controlling._Controlling5 = Nothing
        ElseIf p_tmpController1 Is Nothing Then
            _Controlling._Controlling1 = _Controlling
            _Controlling._Controlling2 = Nothing
            _Controlling._Controlling3 = Nothing
            _Controlling._Controlling4 = Nothing
            _Controlling._Controlling5 = Nothing
        End If
        ' Save marks the object for saving; persistence then depends on _WithCommit or on a commit
        ' already in progress.
        _Controlling.Save()
        If _WithCommit Then _ObjectSpace.CommitChanges()
    End Sub

#End Region

#Region "Constructor..."
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false: 
        ' If (Not IsLoading) Then
        '    It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
        If session.IsObjectsLoading = False Then
            If session.IsObjectsSaving = False Then
                Controllingdirection = eControllingDirection.eNotSet
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs before this node is removed. A parent child count of 1 here means this node is that
    ''' parent's only child, so the parent stops being a parent.
    ''' </summary>
    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()
        If Me.Parent IsNot Nothing Then
            If Me.Parent.Children IsNot Nothing Then
                If Me.Parent.Children.Count = 1 Then
                    TryCast(Me.Parent, Controlling).IsParent = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Before each save, repairs IsParent across every Controlling in the session and then
    ''' refreshes this node's level references.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' Finds nodes flagged as parents that have no children. The loop checks the in-memory
        ' child count again, so only rows whose current Children agree are changed.
        Dim p_NoChildrenCol As XPCollection = New XPCollection(Session, GetType(Controlling), CriteriaOperator.Parse("Children.Count=0 and IsParent=True"))
        For Each row As Controlling In p_NoChildrenCol
            If row.Children.Count = 0 Then
                row.IsParent = False
                row.Save()
            End If
        Next

        ' The reverse case: nodes that have children but are not flagged as parents.
        Dim p_IsNotParent As XPCollection = New XPCollection(Session, GetType(Controlling), CriteriaOperator.Parse("Children.Count<>0 and IsParent=False"))
        For Each row As Controlling In p_IsNotParent
            If row.Children.Count <> 0 Then
                row.IsParent = True
                row.Save()
            End If
        Next

        ' Called without commit because the save of this node is already under way.
        ReconfigureGroup(Nothing, Me, False)
    End Sub


#End Region

#End Region

    Private _RequireCars As Boolean = False
    Public Property RequireCars() As Boolean
        Get
            Return _RequireCars
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("RequireCars", _RequireCars, value)
        End Set
    End Property

    Private _RequireHRPerson As Boolean
    Public Property RequireHRPerson() As Boolean
        Get
            Return _RequireHRPerson
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("RequireHRPerson", _RequireHRPerson, value)
        End Set
    End Property

    Private _RequirePhones As Boolean = False
    Public Property RequirePhones() As Boolean
        Get
            Return _RequirePhones
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("RequirePhones", _RequirePhones, value)
        End Set
    End Property

    ''' <summary>
    ''' Recursively sets direction eIn on this node and all of its descendants, then saves this
    ''' node. Children are cast to Controlling, so every child must be one.
    ''' </summary>
    Private Sub InContrlollingSet(ByVal _p_InControlling As Controlling)
        _p_InControlling.Controllingdirection = eControllingDirection.eIn
        Dim p_col As XPCollection(Of HCategory) = _p_InControlling.Children

        ' A node with no children only keeps the value set just above.
        If p_col.Count = 0 Then
            _p_InControlling.Controllingdirection = eControllingDirection.eIn
        Else
            Dim p_col2 As Controlling = Nothing
            For Each row As HCategory In p_col
                p_col2 = CType(row, Controlling)
                p_col2.Controllingdirection = eControllingDirection.eIn
                ' Recursion goes only into children that have children of their own; they are
                ' saved by that recursive call.
                If p_col2.Children.Count <> 0 Then InContrlollingSet(p_col2)
            Next
        End If
        _p_InControlling.Save()
    End Sub

    ''' <summary>
    ''' Mirror of InContrlollingSet: marks this node and every descendant eOut.
    ''' </summary>
    Private Sub OutContrlollingSet(ByVal _p_OutControlling As Controlling)
        _p_OutControlling.Controllingdirection = eControllingDirection.eOut
        Dim p_col As XPCollection(Of HCategory) = _p_OutControlling.Children

        If p_col.Count = 0 Then
            _p_OutControlling.Controllingdirection = eControllingDirection.eOut
        Else
            Dim p_col2 As Controlling = Nothing
            For Each row As HCategory In p_col
                p_col2 = CType(row, Controlling)
                p_col2.Controllingdirection = eControllingDirection.eOut
                If p_col2.Children.Count <> 0 Then OutContrlollingSet(p_col2)
            Next
        End If
        _p_OutControlling.Save()
    End Sub

    ''' <summary>
    ''' Per-year chart overrides owned by this node through the Controlling-ControllingYear
    ''' association.
    ''' </summary>
    <Association("Controlling-ControllingYear", GetType(ControllingYear))> _
    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property ControllingYear() As XPCollection(Of ControllingYear)
        Get
            Return GetCollection(Of ControllingYear)("ControllingYear")
        End Get
    End Property

    ''' <summary>
    ''' Returns the chart to use for _AccountYear. It starts from the default ChartOfAccounts or
    ''' ChartOfAccounts2, picked by _IsReinvoice, and replaces it with the first ControllingYear row
    ''' whose AccountYear matches.
    ''' </summary>
    Public Function GetChartOfAccounts(ByVal _AccountYear As Int64, ByVal _IsReinvoice As Boolean) As ChartOfAccounts
        Dim p_tmpChartOfAccounts As ChartOfAccounts = Nothing
        Select Case _IsReinvoice
            Case False
                p_tmpChartOfAccounts = Me.ChartOfAccounts
                ' Example: defaults A and B, one row for year N holding C and D. Year N without
                ' reinvoice gives C, year N with reinvoice gives D, and any other year gives A or
                ' B.
                For Each row As ControllingYear In Me.ControllingYear
                    If row.AccountYear = _AccountYear Then
                        ' The override is unconditional, so a matching row with an empty chart
                        ' returns Nothing even when a default exists.
                        p_tmpChartOfAccounts = row.ChartOfAccounts
                        Exit For
                    End If
                Next
            Case True
                ' Reinvoice requests use the second default and the rows' ChartOfAccounts2
                ' instead.
                p_tmpChartOfAccounts = ChartOfAccounts2
                For Each row As ControllingYear In Me.ControllingYear
                    If row.AccountYear = _AccountYear Then
                        p_tmpChartOfAccounts = row.ChartOfAccounts2
                        Exit For
                    End If
                Next
        End Select
        Return p_tmpChartOfAccounts
    End Function
End Class

''' <summary>
''' Per-year entry of a Controlling. It is hidden from navigation and cannot be created on its own;
''' on save, validation requires each chosen chart to have no children, and empty values are not
''' skipped.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<RuleCriteria("RuleCriteria ControllingYear-ChartOfAccounts", DefaultContexts.Save, "ChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria ControllingYear-ChartOfAccounts2", DefaultContexts.Save, "ChartOfAccounts2.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
Public Class ControllingYear
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _Controlling As Controlling
    ''' <summary>
    ''' Owning side of the association whose collection is Controlling.ControllingYear.
    ''' </summary>
    <Association("Controlling-ControllingYear", GetType(Controlling))>
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(value As Controlling)
            SetPropertyValue("Controlling", _Controlling, value)
        End Set
    End Property

    ''' <summary>
    ''' Key that GetChartOfAccounts matches against; the chart lookups below filter on it too.
    ''' </summary>
    Private _AccountYear As Int64
    Public Property AccountYear() As Int64
        Get
            Return _AccountYear
        End Get
        Set(value As Int64)
            SetPropertyValue("AccountYear", _AccountYear, value)
        End Set
    End Property

    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The lookup offers only charts whose AccountYear equals this row's AccountYear.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'")>
    Public Property ChartOfAccounts() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property

    Private _ChartOfAccounts2 As ChartOfAccounts
    ''' <summary>
    ''' Same year filter as ChartOfAccounts; this chart is the one used for reinvoice requests.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'")>
    Public Property ChartOfAccounts2() As ChartOfAccounts
        Get
            Return _ChartOfAccounts2
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts2", _ChartOfAccounts2, value)
        End Set
    End Property

End Class
