' Persistent unit record listed in the GeneralStock navigation group, with a ShortName, two
' further short names, a Description and a DefaultForBusinnes flag. Every setter goes through
' SetPropertyValue, which stores the new value and raises XPO's change notification when it
' differs from the old one.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem("GeneralStock")> _
Public Class Units
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _ShortName_Gb As String
    Public Property ShortName_Gb() As String
        Get
            Return _ShortName_Gb
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName_Gb", _ShortName_Gb, value)
        End Set
    End Property

    Private _Shortname_De As String
    Public Property ShortName_De() As String
        Get
            Return _Shortname_De
        End Get
        Set(ByVal value As String)
            ' The name passed is the property's name, ShortName_De, not the field's differently
            ' cased _Shortname_De. Change notifications are raised under this string, so it must
            ' match the property name.
            SetPropertyValue("ShortName_De", _Shortname_De, value)
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Initialised to False, which is also a Boolean's default, so a new unit starts without the
    ''' flag.
    ''' </summary>
    Private _DefaultForBusinnes As Boolean = False
    Public Property DefaultForBusinnes() As Boolean
        Get
            Return _DefaultForBusinnes
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("DefaultForBusinnes", _DefaultForBusinnes, value)
        End Set
    End Property

End Class
