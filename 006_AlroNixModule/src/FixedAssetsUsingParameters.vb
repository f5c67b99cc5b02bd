' Holds settings for one kind of fixed-asset usage document. These are a ShortName, the
' NumberGenerator that FixedAssetsUsingHeader calls for new document numbers, a ReportData link
' and a CustomersFrom link. Unlike the other classes here, it has no OnSaving and records no
' creation stamp.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
<CreatableItem(False)>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class FixedAssetsUsingParameters
    Inherits BaseObject

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    ''' <summary>
    ''' A header that references these parameters cannot be saved for the first time while this is
    ''' Nothing, because the header's OnSaving calls through it.
    ''' </summary>
    Private _NumberGenerator As NumberGenerator
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    Private _ReportData As ReportData
    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(value As ReportData)
            SetPropertyValue("ReportData", _ReportData, value)
        End Set
    End Property
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Initialize properties default values here.
    End Sub
End Class
