' One result row of a GL check, linked to its PCIGLChecker header. It holds a customer, a partner
' type, free-text connection info and two HUF balances, one from GL and one from PCI.
' DifferenceHUF derives the gap between the two balances on each read.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model

<DefaultClassOptions()> _
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)> _
Public Class PCIGLCheckerRows
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub

    Dim _PCIGLChecker As PCIGLChecker
    Dim _Customers As Customers
    Dim _PartnerType As ePartnerType
    Dim _ConnectInfo As String
    Dim _BallanceHUF_GL As Double
    Dim _BallanceHUF_PCI As Double

    ''' <summary>
    ''' This is the many side of the header's association, so assigning a checker here also puts the
    ''' row into that checker's PCIGLCheckerRows collection, and setting it to Nothing removes it.
    ''' </summary>
    <Association("PCIGLChecker-PCIGLCheckerRows", GetType(PCIGLChecker))>
    Public Property PCIGLChecker() As PCIGLChecker
        Get
            Return _PCIGLChecker
        End Get
        Set(Value As PCIGLChecker)
            SetPropertyValue(Of PCIGLChecker)(nameof(PCIGLChecker), _PCIGLChecker, Value)
        End Set
    End Property

    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(Value As Customers)
            SetPropertyValue(Of Customers)(nameof(Customers), _Customers, Value)
        End Set
    End Property

    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(Value As ePartnerType)
            SetPropertyValue(Of ePartnerType)(nameof(PartnerType), _PartnerType, Value)
        End Set
    End Property

    Public Property ConnectInfo() As String
        Get
            Return _ConnectInfo
        End Get
        Set(Value As String)
            SetPropertyValue(Of String)(nameof(ConnectInfo), _ConnectInfo, Value)
        End Set
    End Property

    Public Property BallanceHUF_GL() As Double
        Get
            Return _BallanceHUF_GL
        End Get
        Set(Value As Double)
            SetPropertyValue(Of Double)(nameof(BallanceHUF_GL), _BallanceHUF_GL, Value)
        End Set
    End Property

    Public Property BallanceHUF_PCI() As Double
        Get
            Return _BallanceHUF_PCI
        End Get
        Set(Value As Double)
            SetPropertyValue(Of Double)(nameof(BallanceHUF_PCI), _BallanceHUF_PCI, Value)
        End Set
    End Property

    ''' <summary>
    ''' Having no setter, this is recalculated on each read and never stored. For example, GL 1500
    ''' and PCI 1200 give 300, so a positive value means the GL balance is higher.
    ''' </summary>
    Public ReadOnly Property DifferenceHUF() As Double
        Get
            Return BallanceHUF_GL - BallanceHUF_PCI
        End Get
    End Property

End Class
