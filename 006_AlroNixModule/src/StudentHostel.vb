' StudentHostel is an Immovables subtype that places a hostel under an existing apartment's
' UniqueObjects node and stores its brutto prices and note. A save-context criteria rule allows
' saving only when UniqueTag is "*" or the chosen Apartments has a UniqueObjects. When a new
' hostel with any other tag is saved, OnSaving calls MakeUniqueObjects_StudentHostel before the
' base save. That method reads the apartment's node and finds or creates three name nodes from it.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' With SkipNullOrEmptyValues False, the rule is also checked when Apartments is empty. In that
''' case Apartments.UniqueObjects is null in the criteria, and only a "*" tag lets the save through.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem("RealEstateStocks")> _
<RuleCriteria("StudentHostel-Apartments", DefaultContexts.Save, "UniqueTag = '*' Or IsNull(Apartments.UniqueObjects) = False", "Csak egyedi azonosítóval rendelkező lakás választható ki!", SkipNullOrEmptyValues:=False)> _
Public Class StudentHostel
    Inherits Immovables

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' New hostels are typed eStudentHostel on creation, and loaded ones keep their stored
        ' type.
        ImmovablesTypes = eImmovablesTypes.eStudentHostel
    End Sub

    Protected Overrides Sub OnSaving()
        ' Only hostels not yet in the database get nodes built, so later saves leave UniqueObjects
        ' unchanged.
        If Session.IsNewObject(Me) Then
            If UniqueTag <> "*" Then MakeUniqueObjects_StudentHostel()
        End If
        MyBase.OnSaving()
    End Sub

    Public Property Apartments() As Apartments
        Get
            Return _Apartments
        End Get
        Set(value As Apartments)
            SetPropertyValue("Apartments", _Apartments, value)
        End Set
    End Property
    Dim _Apartments As Apartments

    Public Property PriceBruttoHUF() As Double
        Get
            Return _PriceBruttoHUF
        End Get
        Set(value As Double)
            SetPropertyValue("PriceBruttoHUF", _PriceBruttoHUF, value)
        End Set
    End Property
    Dim _PriceBruttoHUF As Double

    Dim _PriceNettoHUF As Double

    Public Property PriceBruttoDEV() As Double
        Get
            Return _PriceBruttoDEV
        End Get
        Set(value As Double)
            SetPropertyValue("PriceBruttoDEV", _PriceBruttoDEV, value)
        End Set
    End Property
    Dim _PriceBruttoDEV As Double

    Dim _PriceNettoDEV As Double

    <Size(SizeAttribute.Unlimited)>
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Note", _Note, value)
        End Set
    End Property
    Dim _Note As String

    ''' <summary>
    ''' An empty tag fails validation on save, and "*" skips the node building in OnSaving.
    ''' </summary>
    <RuleRequiredField("StudentHostel-UniqueTag", DefaultContexts.Save)>
    Public Property UniqueTag() As String
        Get
            Return _UniqueTag
        End Get
        Set(ByVal value As String)
            SetPropertyValue("UniqueTag", _UniqueTag, value)
        End Set
    End Property
    Dim _UniqueTag As String

    ''' <summary>
    ''' Names come from Apartments.UniqueObjects.ToString and are reused if they already exist. Take
    ''' that string as "B" and UniqueTag as "12": the method finds or creates "B", then "B-X" and
    ''' "B-12" both under "B", and assigns "B-12" to this hostel. A Nothing Apartments or
    ''' UniqueObjects throws NullReferenceException.
    ''' </summary>
    Public Sub MakeUniqueObjects_StudentHostel()
        Dim OwnerName As String = Apartments.UniqueObjects.ToString
        Dim RealParent As String = Apartments.UniqueObjects.ToString & "-X"
        Dim ThisParent As UniqueObjects, RealParentHeaderObject As UniqueObjects

        'Ha nincs az OwnerName alatt vezetı hivatkozás, hozzáadjuk az adott Parentre:
        ThisParent = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", OwnerName))
        If ThisParent Is Nothing Then
            ThisParent = New UniqueObjects(Session)
            ThisParent.Name = OwnerName
            ThisParent.Save()
        End If

        RealParentHeaderObject = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", RealParent))
        If RealParentHeaderObject Is Nothing Then
            RealParentHeaderObject = New UniqueObjects(Session)
            RealParentHeaderObject.Name = RealParent
            RealParentHeaderObject.Parent = ThisParent
            RealParentHeaderObject.Save()
        End If

        ' This reads the backing field directly, which holds the same value as the UniqueTag
        ' property.
        Dim SearchCode As String = Apartments.UniqueObjects.ToString & "-" & _UniqueTag
        Dim ThisParentRealHeader As UniqueObjects = Session.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Name=?", SearchCode))
        If ThisParentRealHeader Is Nothing Then
            ThisParentRealHeader = New UniqueObjects(Session)
            ThisParentRealHeader.Name = SearchCode
            ThisParentRealHeader.Parent = ThisParent
            ThisParentRealHeader.Save()
        End If
        Me.UniqueObjects = ThisParentRealHeader

    End Sub

End Class
