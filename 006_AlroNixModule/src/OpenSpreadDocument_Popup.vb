' Backs a non-persistent pop-up that carries spreadsheet content as an XML string, with the
' BusinessDirectory it relates to. Because the class is non-persistent, nothing set here is
' written to the database.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent>
Public Class OpenSpreadDocument_Popup
    Inherits BaseObject

    Private _BusinessDirectory As BusinessDirectory
    Private _SpreadXML As String

    Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Public Property BusinessDirectory As BusinessDirectory
        Get
            Return _BusinessDirectory
        End Get
        Set
            SetPropertyValue("BusinessDirectory", _BusinessDirectory, Value)
        End Set
    End Property

    ''' <summary>
    ''' Size -1 removes the length limit for the XML content.
    ''' </summary>
    <Size(-1)>
    Public Property SpreadXML As String
        Get
            Return _SpreadXML
        End Get
        Set
            SetPropertyValue("SpreadXML", _SpreadXML, Value)
        End Set
    End Property
End Class
