' Persistent configuration record listed under the "BusinessStocks" navigation group. It ties a
' CustomersFrom, a NumberGenerator and a StorageMoveType together with a short name and
' description. Saving requires both CustomersFrom and NumberGenerator to be set. The
' StorageMoveType picker is limited to one MoveType value. Every setter goes through
' SetPropertyValue, so edits raise change notifications and mark the object modified.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions, NavigationItem("BusinessStocks")> _
Partial Public Class RecipeExecutionSimpleType
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _CustomersFrom As CustomersFrom
    Private _ShortName As String
    Private _Description As String
    Private _NumberGenerator As NumberGenerator
    Private _StorageMoveType As StorageMoveType

    ''' <summary>
    ''' Save-context rule; an object with no CustomersFrom fails validation and is not saved.
    ''' </summary>
    <RuleRequiredField("RecipeExecutionSimpleType - CustomersFrom", DefaultContexts.Save)> _
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Like CustomersFrom, this must be set before the record can be saved.
    ''' </summary>
    <RuleRequiredField("RecipeExecutionSimpleType - NumberGenerator", DefaultContexts.Save)> _
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    ''' <summary>
    ''' The criterion only narrows the lookup list shown in the UI to records with MoveType 5; a
    ''' value assigned from code is not checked against it.
    ''' </summary>
    <DataSourceCriteria("MoveType=5")> _
    Public Property StorageMoveType As StorageMoveType
        Get
            Return _StorageMoveType
        End Get
        Set(ByVal value As StorageMoveType)
            SetPropertyValue(Of StorageMoveType)("StorageMoveType", _StorageMoveType, value)
        End Set
    End Property

End Class
