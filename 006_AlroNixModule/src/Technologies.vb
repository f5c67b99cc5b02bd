' Describes a technology record that gets a document number when saved and gathers its related
' products, services, customers, contacts and business-directory entries. The four detail
' collections are not stored. Each read queries the matching link class, such as
' TechnologiesProducts, for rows that point at this object and copies their targets into a new
' collection. Technologies_BusinessDirectory builds on Products and Services: it adds the
' directory entry of each product, of each product's group, of each service and of this record,
' and uses RecursiveBusinessDirectory to descend below any entry that has children. OnSaving takes
' the number from the NumberGenerator of the chosen TechnologiesParameters.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.AuditTrail
Imports DevExpress.Data.Filtering

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class Technologies
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Insert your initialization code here
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Only the creation stamp is limited to the first save. The number check below runs on
        ' every save.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If

        ' Only an empty or Nothing number is replaced, so a number typed by hand or set earlier is
        ' kept, and clearing the number before a save draws a new one. TechnologiesParameters and
        ' its NumberGenerator must both be set here, otherwise the member access throws a
        ' NullReferenceException.
        If String.IsNullOrEmpty(DocumentNumber) Then
            DocumentNumber = TechnologiesParameters.NumberGenerator.GetNewNumber(TechnologiesParameters.NumberGenerator, "", "")
        End If
    End Sub

    ''' <summary>
    ''' This record's own directory entry, which Technologies_BusinessDirectory adds after the
    ''' entries of its products and services.
    ''' </summary>
    Public Property MasterBusinessDirectory As BusinessDirectory
        Get
            Return _MasterBusinessDirectory
        End Get
        Set(value As BusinessDirectory)
            SetPropertyValue("MasterBusinessDirectory", _MasterBusinessDirectory, value)
        End Set
    End Property
    Private _MasterBusinessDirectory As BusinessDirectory

    Public Property DocumentNumber As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Private _DocumentNumber As String

    <RuleRequiredField("Technologies - ShortName", DefaultContexts.Save)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _ShortName As String
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    Private _Description As String

    ''' <summary>
    ''' NonCloneable leaves this value out of a clone, so the copy is stamped at its own first save.
    ''' ObjectCreated below works the same way.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _ObjectCreated As Date


    ''' <summary>
    ''' This is required for Save because OnSaving reads its NumberGenerator to number the record.
    ''' </summary>
    <RuleRequiredField("Technologies - TechnologiesParameters", DefaultContexts.Save)>
    Public Property TechnologiesParameters As TechnologiesParameters
        Get
            Return _TechnologiesParameters
        End Get
        Set(value As TechnologiesParameters)
            SetPropertyValue("TechnologiesParameters", _TechnologiesParameters, value)
        End Set
    End Property
    Dim _TechnologiesParameters As TechnologiesParameters


    'DETAIL ENTITY
    <VisibleInListView(False)>
    Public ReadOnly Property Products As XPCollection(Of [Module].Products)
        Get
            ' The criterion 1=2 matches no row, so the collection starts empty and holds only the
            ' objects added below. A new collection is built on every read, so adding to it or
            ' removing from it changes no link row.
            Dim result2 As New XPCollection(Of [Module].Products)(Session, CriteriaOperator.Parse("1=2"))
            ' The content and order of the result follow the TechnologiesProducts rows whose
            ' Technologies reference is this object.
            Dim result1 As New XPCollection(Of [Module].TechnologiesProducts)(Session, CriteriaOperator.Parse("Technologies=?", Me))
            For Each row1 As [Module].TechnologiesProducts In result1
                result2.Add(row1.Products)
            Next
            Return result2
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property Services As XPCollection(Of Services)
        Get
            ' Services, Customers and Contacts repeat the Products pattern over their own link
            ' classes.
            Dim result2 As New XPCollection(Of Services)(Session, CriteriaOperator.Parse("1=2"))
            Dim result1 As New XPCollection(Of [Module].TechnologiesServices)(Session, CriteriaOperator.Parse("Technologies=?", Me))
            For Each row1 As [Module].TechnologiesServices In result1
                result2.Add(row1.Services)
            Next
            Return result2
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property Customers As XPCollection(Of Customers)
        Get
            Dim result2 As New XPCollection(Of Customers)(Session, CriteriaOperator.Parse("1=2"))
            Dim result1 As New XPCollection(Of [Module].TechnologiesCustomers)(Session, CriteriaOperator.Parse("Technologies=?", Me))
            For Each row1 As [Module].TechnologiesCustomers In result1
                result2.Add(row1.Customers)
            Next
            Return result2
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property Contacts As XPCollection(Of Contacts)
        Get
            Dim result2 As New XPCollection(Of Contacts)(Session, CriteriaOperator.Parse("1=2"))
            Dim result1 As New XPCollection(Of [Module].TechnologiesContacts)(Session, CriteriaOperator.Parse("Technologies=?", Me))
            For Each row1 As [Module].TechnologiesContacts In result1
                result2.Add(row1.Contacts)
            Next
            Return result2
        End Get
    End Property


    <VisibleInListView(False)>
    Public ReadOnly Property Technologies_BusinessDirectory As XPCollection(Of BusinessDirectory)
        Get
            ' Each source adds its entry first, then descends when that entry's Children is not
            ' empty. Example: product entry A has children, and A's NestedBusinessDirectory holds
            ' B and C, where only C has children and C's NestedBusinessDirectory holds D. The
            ' result receives A, B, C, D in that order.
            Dim result2 As New XPCollection(Of BusinessDirectory)(Session, CriteriaOperator.Parse("1=2")) ' per preparare un filtro non valido o se non labbiamo


            ' Reading Products here runs its link query again.
            For Each row1 As Products In Products 'cerca la technologia productgroup
                If row1.MasterBusinessDirectory IsNot Nothing Then
                    If row1.MasterBusinessDirectory.Children.Count > 0 Then
                        result2.Add(row1.MasterBusinessDirectory)
                        RecursiveBusinessDirectory(result2, row1.MasterBusinessDirectory.NestedBusinessDirectory)
                    Else
                        result2.Add(row1.MasterBusinessDirectory)
                    End If
                End If

                ' A product with no group, or a group with no entry, adds nothing from this
                ' branch.
                If row1.ProductGroups IsNot Nothing Then
                    If row1.ProductGroups.MasterBusinessDirectory IsNot Nothing Then
                        If row1.ProductGroups.MasterBusinessDirectory.Children.Count > 0 Then
                            result2.Add(row1.ProductGroups.MasterBusinessDirectory)
                            RecursiveBusinessDirectory(result2, row1.ProductGroups.MasterBusinessDirectory.NestedBusinessDirectory)
                        Else
                            result2.Add(row1.ProductGroups.MasterBusinessDirectory)
                        End If
                    End If
                End If

            Next

            ' A service contributes only its own entry, because it has no group step.
            For Each row1 As Services In Services
                If row1.MasterBusinessDirectory IsNot Nothing Then
                    If row1.MasterBusinessDirectory.Children.Count > 0 Then
                        result2.Add(row1.MasterBusinessDirectory)
                        RecursiveBusinessDirectory(result2, row1.MasterBusinessDirectory.NestedBusinessDirectory)
                    Else
                        result2.Add(row1.MasterBusinessDirectory)
                    End If
                End If
            Next

            ' With no entry of its own, the result holds only what the products and services
            ' added. With none of the three sources set, the result stays empty.
            If MasterBusinessDirectory IsNot Nothing Then
                If MasterBusinessDirectory.Children.Count > 0 Then
                    result2.Add(MasterBusinessDirectory)
                    RecursiveBusinessDirectory(result2, MasterBusinessDirectory.NestedBusinessDirectory)
                Else
                    result2.Add(MasterBusinessDirectory)
                End If
            End If

            Return result2
        End Get
    End Property

    ''' <summary>
    ''' Adds every entry of _NestedBusinessDirectory to the list. When an entry's Children is not
    ''' empty, it descends into that entry's NestedBusinessDirectory before moving to the next
    ''' sibling, so the list comes out depth first, each parent before its descendants. The Children
    ''' count decides only whether to descend, because both branches add the entry.
    ''' </summary>
    Private Sub RecursiveBusinessDirectory(ByVal _BusinessDirectoryList As XPCollection(Of BusinessDirectory), _NestedBusinessDirectory As XPCollection(Of BusinessDirectory))
        For Each obj As BusinessDirectory In _NestedBusinessDirectory
            If obj.Children.Count > 0 Then
                _BusinessDirectoryList.Add(obj)
                RecursiveBusinessDirectory(_BusinessDirectoryList, obj.NestedBusinessDirectory)
            Else
                _BusinessDirectoryList.Add(obj)
            End If
        Next
    End Sub

End Class
