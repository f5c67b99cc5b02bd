' Computes list-view defaults for a year-based date filter and for six header and footer texts.
' The two filter values are copied from the list view's class node. The six texts come from the
' application-wide Options node cast to IModelOptionsExtender, so one setting in Options reaches
' every list view. The getters fall back to False or an empty string when the class, application
' or options node is missing. The interface block compiles only when REPEATED_IN_MODELINTERFACE is
' defined.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports System

<DomainLogic(GetType(IModelListViewExtender))> _
Public NotInheritable Class IModelListViewExtenderLogic
    ''' <summary>
    ''' Without a class node, the year filter is off by default.
    ''' </summary>
    Public Shared Function Get_DefaultDateYearInFilter(ByVal modelListView As IModelListView) As Boolean
        If modelListView.ModelClass IsNot Nothing Then
            Return CType(modelListView.ModelClass, IModelClassAllowSort).DefaultDateYearInFilter
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the name of the property the year filter applies to. When there is no class node it
    ''' returns an empty string rather than Nothing.
    ''' </summary>
    Public Shared Function Get_DefaultDateYearInFilterProperty(ByVal modelListView As IModelListView) As String
        If modelListView.ModelClass IsNot Nothing Then
            Return CType(modelListView.ModelClass, IModelClassAllowSort).DefaultDateYearInFilterProperty
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Two separate guards give the same empty result: a missing Application node or a missing
    ''' Options node. TryCast yields Nothing when Options does not implement IModelOptionsExtender,
    ''' and reading HeaderLeft then throws NullReferenceException instead of returning an empty
    ''' string.
    ''' </summary>
    Public Shared Function Get_HeaderLeft(ByVal modelListView As IModelListView) As String
        If modelListView.Application IsNot Nothing Then
            If modelListView.Application.Options IsNot Nothing Then
                Return TryCast(modelListView.Application.Options, IModelOptionsExtender).HeaderLeft
            End If
            Return ""
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Uses the same lookup and fallbacks as Get_HeaderLeft, but reads HeaderCenter from the
    ''' Options node.
    ''' </summary>
    Public Shared Function Get_HeaderCenter(ByVal modelListView As IModelListView) As String
        If modelListView.Application IsNot Nothing Then
            If modelListView.Application.Options IsNot Nothing Then
                Return TryCast(modelListView.Application.Options, IModelOptionsExtender).HeaderCenter
            End If
            Return ""
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Uses the same lookup as Get_HeaderLeft, reading HeaderRight.
    ''' </summary>
    Public Shared Function Get_HeaderRight(ByVal modelListView As IModelListView) As String
        If modelListView.Application IsNot Nothing Then
            If modelListView.Application.Options IsNot Nothing Then
                Return TryCast(modelListView.Application.Options, IModelOptionsExtender).HeaderRight
            End If
            Return ""
        End If
        Return ""
    End Function
    ''' <summary>
    ''' The three footer getters repeat the header pattern, each reading its matching property from
    ''' the Options node.
    ''' </summary>
    Public Shared Function Get_FooterLeft(ByVal modelListView As IModelListView) As String
        If modelListView.Application IsNot Nothing Then
            If modelListView.Application.Options IsNot Nothing Then
                Return TryCast(modelListView.Application.Options, IModelOptionsExtender).FooterLeft
            End If
            Return ""
        End If
        Return ""
    End Function
    Public Shared Function Get_FooterCenter(ByVal modelListView As IModelListView) As String
        If modelListView.Application IsNot Nothing Then
            If modelListView.Application.Options IsNot Nothing Then
                Return TryCast(modelListView.Application.Options, IModelOptionsExtender).FooterCenter
            End If
            Return ""
        End If
        Return ""
    End Function
    Public Shared Function Get_FooterRight(ByVal modelListView As IModelListView) As String
        If modelListView.Application IsNot Nothing Then
            If modelListView.Application.Options IsNot Nothing Then
                Return TryCast(modelListView.Application.Options, IModelOptionsExtender).FooterRight
            End If
            Return ""
        End If
        Return ""
    End Function
End Class


#If REPEATED_IN_MODELINTERFACE Then
''' <summary>
''' Inherits the list-view sort interface, so a node of this type also exposes AllowSort and
''' IsListViewProcess.
''' </summary>
Public Interface IModelListViewExtender
    Inherits IModelListViewAllowSort

    <Browsable(True)> _
        <DisplayName("DefaultDateYearInFilter")> _
        <Category("Behavior")> _
        ReadOnly Property DefaultDateYearInFilter() As Boolean
    <Browsable(True)> _
        <DisplayName("DefaultDateYearInFilterProperty")> _
        <Category("Behavior")> _
        ReadOnly Property DefaultDateYearInFilterProperty() As String

    <Browsable(True)> _
    <DisplayName("HeaderLeft")> _
    <Category("Behavior")> _
    ReadOnly Property HeaderLeft() As String

    <Browsable(True)> _
    <DisplayName("HeaderCenter")> _
    <Category("Behavior")> _
    ReadOnly Property HeaderCenter() As String

    <Browsable(True)> _
    <DisplayName("HeaderRight")> _
    <Category("Behavior")> _
    ReadOnly Property HeaderRight() As String

    <Browsable(True)> _
    <DisplayName("FooterLeft")> _
    <Category("Behavior")> _
    ReadOnly Property FooterLeft() As String

    <Browsable(True)> _
    <DisplayName("FooterCenter")> _
    <Category("Behavior")> _
    ReadOnly Property FooterCenter() As String

    <Browsable(True)> _
    <DisplayName("FooterRight")> _
    <Category("Behavior")> _
    ReadOnly Property FooterRight() As String

End Interface
#End If
