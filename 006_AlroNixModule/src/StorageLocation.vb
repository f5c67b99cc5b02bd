Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Listed for the application but hidden from navigation and not creatable from the user
''' interface.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class StorageLocation
    Inherits BaseObject ' From DevExpress.Persistent.BaseImpl)
    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here or place it only when the IsLoading property is false:
        ' If Not IsLoading Then
        '   It is now OK to place your initialization code here.
        ' End If
        ' or as an alternative, move your initialization code into the AfterConstruction method.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Set default values here.
    End Sub

    Dim _ShortName As String
    Dim _Barcode As String
    Dim _Storage As Storage
    Dim _BarcodeEAN13Base As String

    Public Property Barcode As String
        Get
            Return _Barcode
        End Get
        Set(value As String)
            SetPropertyValue("Barcode", _Barcode, value)
        End Set
    End Property

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Public Property Storage As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue("Storage", _Storage, value)
        End Set
    End Property
    ''' <summary>
    ''' Non-persistent input whose only job is to fill Barcode. ImmediatePostData posts each
    ''' edit at once, so Barcode refreshes while the user types.
    ''' </summary>
    <NonPersistent(), ImmediatePostData()> _
    Public Property BarcodeEAN13Base() As String
        Get
            Return _BarcodeEAN13Base
        End Get
        Set(ByVal value As String)
            SetPropertyValue("BarcodeEAN13Base", _BarcodeEAN13Base, value)
            ' No generation while the session loads or saves objects, so a stored Barcode is
            ' left as it is.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Barcode changes only for a 12-character base. For any other input the
                ' existing Barcode is kept.
                If EAN13Generator(value) <> "" Then
                    Barcode = EAN13Generator(value)
                Else
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Appends an EAN-13 check digit to a 12-character base. Returns "" for Nothing or any
    ''' other length. Val turns a non-digit character into 0.
    ''' </summary>
    Function EAN13Generator(_Base As String) As String
        If _Base = Nothing Then Return ""
        Dim Cntr As Long = 0, Cntr_1 As Long = 0, E As Long = 0
        If _Base.Length = 12 Then
            For Cntr = 1 To Len(_Base)
                ' Positions count from 1. Even positions are weighted 3 and odd positions 1.
                ' For example, "000000000001" sums to 3, so the check digit is 10 - 3 = 7,
                ' giving "0000000000017".
                If Cntr Mod 2 = 0 Then
                    'Páros poziciójú elem 3-mal szorzandó
                    E = E + (Val(Mid(_Base, Cntr, 1)) * 3)
                Else
                    'Páratlan poziciójú elem a helyén marad
                    E = E + Val(Mid(_Base, Cntr, 1))
                End If
            Next
            E = 10 - (E Mod 10)
            ' A sum that is a multiple of 10 would give 10. Mapping it to 0 keeps the check
            ' digit to one character.
            If E = 10 Then E = 0
            Return _Base + LTrim(RTrim(E))
        Else
            Return ""
        End If
    End Function

End Class
