' Pairs a ledger document type value with a reference to a Rule5DMatrix. Both are plain properties
' set through SetPropertyValue, with no coupling or checks between them.
Imports Microsoft.VisualBasic



Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Layout


''' <summary>
''' Links one ledger document type to the Rule5DMatrix that sets which cost dimensions it shows and
''' requires. CreatableItem(False) keeps it out of the New menu.
''' </summary>
<DefaultClassOptions, NavigationItem("FinancialStock"), CreatableItem(False)> Public Class Rule5DforGL
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' No defaults are set here, so a new record starts with no matrix and the default value of
    ''' eGLDocumentType.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Public Property Rule5DMatrix As Rule5DMatrix
        Get
            Return _Rule5DMatrix
        End Get
        Set(ByVal value As Rule5DMatrix)
            ' Only the reference is stored; the matrix keeps its own flag coupling, and this class
            ' reads none of its flags.
            SetPropertyValue("Rule5DMatrix", _Rule5DMatrix, value)
        End Set
    End Property

    Public Property GLDocumentType As eGLDocumentType
        Get
            Return _GLDocumentType
        End Get
        Set(ByVal value As eGLDocumentType)
            SetPropertyValue("GLDocumentType", _GLDocumentType, value)
        End Set
    End Property
    ''' <summary>
    ''' Backing fields, each written only through SetPropertyValue in its property setter.
    ''' </summary>
    Private _GLDocumentType As eGLDocumentType
    Private _Rule5DMatrix As Rule5DMatrix
End Class
